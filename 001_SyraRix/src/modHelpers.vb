Imports System.Text

''' <summary>
''' Helpers shared by the readers, devices and outputs.
''' </summary>
Public Module modHelpers

    Public Function BytesToHexString(abytData() As Byte) As String
        Dim sbResult As New StringBuilder(abytData.Length * 2)

        For Each bytValue As Byte In abytData
            sbResult.Append(bytValue.ToString("X2"))
        Next

        Return sbResult.ToString()
    End Function

    ''' <summary>
    ''' Spaces between groups of digits, as readers write them, are skipped.
    ''' </summary>
    Public Function HexStringToBytes(strHex As String) As Byte()
        strHex = strHex.Replace(" ", "")
        Dim abytResult(strHex.Length \ 2 - 1) As Byte

        For intIndex As Integer = 0 To abytResult.Length - 1
            abytResult(intIndex) = Convert.ToByte(strHex.Substring(intIndex * 2, 2), 16)
        Next

        Return abytResult
    End Function

    Public Function ArraysEqual(abytFirst() As Byte, abytSecond() As Byte) As Boolean
        If abytFirst Is Nothing OrElse abytSecond Is Nothing Then Return abytFirst Is abytSecond

        Return abytFirst.SequenceEqual(abytSecond)
    End Function

    ''' <summary>
    ''' Format16H20D takes the ID's last 8 bytes (16 hex digits) as one unsigned number and writes
    ''' it with 20 decimal digits; FormatHex writes the whole ID in hex.
    ''' </summary>
    Public Function FormatTag(abytTagID() As Byte, ofeFormat As OutputFormatEnum) As String
        Select Case ofeFormat
            Case OutputFormatEnum.Format16H20D
                Dim strHex As String = BytesToHexString(abytTagID)

                If strHex.Length > 16 Then strHex = strHex.Substring(strHex.Length - 16)

                Return If(strHex.Length = 0, 0UL, Convert.ToUInt64(strHex, 16)).ToString("D20")
            Case Else
                Return BytesToHexString(abytTagID)
        End Select
    End Function

    ''' <summary>
    ''' Turns the {CR} and {TAB} tags of the prefix and suffix settings into the characters that
    ''' the keyboard output types as Enter and Tab.
    ''' </summary>
    Public Function ParseTaggedString(strText As String) As String
        If strText Is Nothing Then Return String.Empty

        Return strText.Replace("{CR}", vbCr).Replace("{TAB}", vbTab)
    End Function

End Module
