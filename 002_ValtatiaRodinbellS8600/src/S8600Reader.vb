' Talks to the reader over TCP or a serial port using framed binary packets. Every operation
' writes one frame with SendPacket and reads the reply with ReceivePacket. Most replies then go to
' HandleReaderError, which requires the reply's command to match and turns a one-byte failure
' status into a ReaderException. PerformInventory selects each requested antenna in turn and
' raises TagDiscovered on the calling thread for every tag frame as it is read. Nothing is locked,
' so each call must finish before another starts on the same reader.
Imports System.IO.Ports

Public Class S8600Reader
    Implements IDisposable

#Region "Member Variables"
    ''' <summary>
    ''' Transport chosen by the constructor; every frame goes out through its Write and every reply
    ''' byte comes in through its Read.
    ''' </summary>
    Private WithEvents m_rcComms As ReaderConnection

    Private m_blnDisposed As Boolean
#End Region

#Region "Events"
    Public Event TagDiscovered As EventHandler(Of TagDiscoveredEventArgs)
#End Region

#Region "Properties"
    ''' <summary>
    ''' Limit for each single Read in ReceivePacket, not for a whole reply; the scan for a start
    ''' byte may make many reads, so a reply can take longer than this. Both constructors set it to
    ''' five seconds.
    ''' </summary>
    Public Property ReceiveTimeout As TimeSpan

    Public Property Connected As Boolean
        Get
            Return m_rcComms.Connected
        End Get
        Set

        End Set
    End Property
#End Region

    ' Sometimes the resets from this class will put the reader into a state that won't communicate

#Region "Constructors/Destructors"
    ''' <summary>
    ''' Only builds the socket; Connect must run before any command.
    ''' </summary>
    Public Sub New(iepDeviceEndpoint As System.Net.IPEndPoint)
        Me.ReceiveTimeout = TimeSpan.FromSeconds(5)

        m_rcComms = New TcpKeepAliveSocket(iepDeviceEndpoint)
    End Sub

    Public Sub New(strPort As String, intBaudRate As Integer, Optional pParity As Parity = Parity.None, Optional intDataBits As Integer = 8, Optional sbStopBits As StopBits = StopBits.One)
        Me.ReceiveTimeout = TimeSpan.FromSeconds(5)

        m_rcComms = New SerialPortComms(strPort, intBaudRate, pParity, intDataBits, sbStopBits)
    End Sub
#End Region

#Region "Public Functions"
    Public Sub Connect()
        ' Connect to the reader
        m_rcComms.Connect()

        ' Need to clear the address of any reader we find
        SendPacket(New ReaderPacket(&HFF, CommandEnum.CmdSetReaderAddress, New Byte(0) {}))
        ' The set-address frame goes to &HFF with one zero data byte, the same address 0 every
        ' later command uses; a reply to another command or a failure status throws and leaves the
        ' link open.
        HandleReaderError(CommandEnum.CmdSetReaderAddress, ReceivePacket())
    End Sub

    Public Sub Disconnect()
        m_rcComms.Disconnect()
    End Sub

    ''' <summary>
    ''' No reply is awaited before disconnecting; Connect has to be called again, which also repeats
    ''' the address reset.
    ''' </summary>
    Public Sub Reset()
        ' Send the reset command
        SendPacket(New ReaderPacket(0, CommandEnum.CmdReset))

        ' Disconnect from the reader
        Disconnect()
    End Sub

    ''' <summary>
    ''' Opens the link and writes five reset frames back to back; no reply is read and the link
    ''' stays open afterwards.
    ''' </summary>
    Public Sub FloodReset()
        ' Connect to the reader
        m_rcComms.Connect()

        For I As Integer = 0 To 4
            ' Send the reset command
            SendPacket(New ReaderPacket(0, CommandEnum.CmdReset))
        Next
    End Sub

    ''' <summary>
    ''' Reply data must be exactly two bytes, major then minor, so {1, 3} gives version 1.3. A
    ''' one-byte failure status fails the size check too and comes out as IOException, not
    ''' ReaderException.
    ''' </summary>
    Public Function GetFirmwareVersion() As Version
        ' Send the command
        SendPacket(New ReaderPacket(0, CommandEnum.CmdGetFirmwareVersion))

        ' Get the response
        Dim rpPacket As ReaderPacket = ReceivePacket()

        ' Check command
        If rpPacket.Command <> CommandEnum.CmdGetFirmwareVersion Then Throw New IO.IOException("Invalid response from reader: Got response to different command")

        ' Check data
        If rpPacket.Data.Length <> 2 Then Throw New IO.IOException("Invalid response from reader: Packet size is incorrect")

        ' Build version
        Return New Version(rpPacket.Data(0), rpPacket.Data(1))
    End Function

    ''' <summary>
    ''' The power byte is sent unchecked; a value the reader rejects comes back as a failure status
    ''' and throws ReaderException.
    ''' </summary>
    Public Sub SetOutputPower(bytPower As Byte)
        ' Send the command
        SendPacket(New ReaderPacket(0, CommandEnum.CmdSetOutputPower, {bytPower}))

        ' Get the response
        HandleReaderError(CommandEnum.CmdSetOutputPower, ReceivePacket())
    End Sub

    ''' <summary>
    ''' The beeper mode byte is 1 when enabled and 0 otherwise.
    ''' </summary>
    Public Sub SetBeepEnabled(blnEnabled As Boolean)
        ' Send the command
        SendPacket(New ReaderPacket(0, CommandEnum.CmdSetBeeperMode, {CByte(If(blnEnabled, 1, 0))}))

        ' Get the response
        HandleReaderError(CommandEnum.CmdSetBeeperMode, ReceivePacket())
    End Sub

    ''' <summary>
    ''' Two data bytes give whole degrees: a first byte of 0 marks a negative reading and any other
    ''' value a positive one, so {0, 5} gives -5 and {1, 25} gives 25.
    ''' </summary>
    Public Function GetReaderTemperature() As Decimal
        ' Send the command
        SendPacket(New ReaderPacket(0, CommandEnum.CmdGetReaderTemperature))

        ' Get the response
        Dim rpPacket As ReaderPacket = ReceivePacket()

        ' Check command
        If rpPacket.Command <> CommandEnum.CmdGetReaderTemperature Then
            Throw New IO.IOException("Invalid response from reader: Got response to different command")
        End If

        ' Check data
        If rpPacket.Data.Length = 1 Then
            ' A one-byte reply is a status: success returns 0 and any failure throws.
            HandleReaderError(CommandEnum.CmdGetReaderTemperature, rpPacket)

            Return 0
        ElseIf rpPacket.Data.Length <> 2 Then
            Throw New IO.IOException("Invalid response from reader: Packet size is incorrect")
        End If

        ' Apply sign
        If rpPacket.Data(0) = 0 Then
            ' Negative
            Return 0 - CDec(rpPacket.Data(1))
        Else
            ' Positive
            Return CDec(rpPacket.Data(1))
        End If
    End Function

    ''' <summary>
    ''' Tests bits 0 to 3 in ascending order, so Antenna0 Or Antenna2 (5) runs antenna 0 then
    ''' antenna 2; any exception stops the remaining antennas.
    ''' </summary>
    Public Sub PerformInventory(aeAntennas As AntennaEnum)
        For intAntenna As Integer = 0 To 3
            ' Math.Pow(2, n) gives the flag for antenna n: 1, 2, 4, 8.
            If (aeAntennas And CLng(Math.Pow(2, intAntenna))) <> 0 Then
                SetWorkingAntenna(intAntenna)
                RunInventoryCommand()
            End If
        Next
    End Sub
#End Region

#Region "Private Functions"
    ''' <summary>
    ''' The zero-based antenna number is sent as a single byte; a failure status throws
    ''' ReaderException.
    ''' </summary>
    Private Sub SetWorkingAntenna(intAntennaID As Integer)
        Dim abytData As Byte() = New Byte(0) {}
        abytData(0) = CByte(intAntennaID)

        ' Send the command
        SendPacket(New ReaderPacket(0, CommandEnum.CmdSetWorkAntenna, abytData))

        ' Get the response
        Dim rpPacket As ReaderPacket = ReceivePacket()

        ' Handle
        HandleReaderError(CommandEnum.CmdSetWorkAntenna, rpPacket)
    End Sub

    ''' <summary>
    ''' The three parameter bytes are sent as they stand. Replies are classified by data length
    ''' alone: one byte is a status, seven ends the pass, eight or more is a tag, and two to six are
    ''' skipped; the command byte of these frames is not checked.
    ''' </summary>
    Private Sub RunInventoryCommand()
        Dim abytData As Byte() = New Byte(2) {}
        abytData(0) = 1
        abytData(1) = 0
        abytData(2) = 1

        ' Send the command
        SendPacket(New ReaderPacket(0, CommandEnum.CmdEpcSetCustomizedSessionTargetInventory, abytData))

        ' Get the response
        While True
            ' Each read waits at most ReceiveTimeout; if no closing frame arrives, the exception
            ' from Read ends the whole inventory.
            Dim rpPacket As ReaderPacket = ReceivePacket()

            If rpPacket.Data.Length = 1 Then
                ' AntennaMissingError ends this antenna's pass without throwing, so the
                ' remaining antennas still run.
                If rpPacket.Data(0) = ErrorCodeEnum.AntennaMissingError Then
                    Exit While
                Else
                    ' A status other than success throws; a success status ends the pass quietly,
                    ' as AntennaMissingError does, but through Exit Sub.
                    HandleReaderError(CommandEnum.CmdEpcSetCustomizedSessionTargetInventory, rpPacket)

                    Exit Sub
                End If
            ElseIf rpPacket.Data.Length = 7 Then
                ' End-of-inventory message
                Exit While
            ElseIf rpPacket.Data.Length >= 8 Then
                RaiseEvent TagDiscovered(Me, New TagDiscoveredEventArgs(ExtractTag(rpPacket.Data)))
            End If
        End While
    End Sub

    ''' <summary>
    ''' Payload layout: the low two bits of byte 0 give the antenna 0 to 3, bytes 1 and 2 the PC,
    ''' everything from byte 3 up to the last byte the EPC, and the last byte the RSSI with its top
    ''' bit cleared. A 16-byte payload yields a 12-byte EPC from bytes 3 to 14, and a final &amp;HC5
    ''' gives RSSI &amp;H45.
    ''' </summary>
    Private Function ExtractTag(abytData As Byte()) As Tag
        Dim bytAntennaID As Byte
        Dim abytPc As Byte() = New Byte(1) {}
        ' Length - 4 elements: the bytes between the PC and the RSSI.
        Dim abytEpc As Byte() = New Byte(abytData.Length - 5) {}
        Dim bytRssi As Byte

        bytAntennaID = CByte(abytData(0) And &H3)

        Array.Copy(abytData, 1, abytPc, 0, 2)
        Array.Copy(abytData, 3, abytEpc, 0, abytData.Length - 4)

        bytRssi = CByte(abytData(abytData.Length - 1) And &H7F)

        Return New Tag(bytAntennaID, abytPc, abytEpc, bytRssi)
    End Function

    ''' <summary>
    ''' Only a one-byte payload counts as a status, so replies carrying data pass once their command
    ''' matches.
    ''' </summary>
    Private Sub HandleReaderError(ceExpectedCommand As CommandEnum, rpPacket As ReaderPacket)
        If rpPacket.Command <> ceExpectedCommand Then Throw New IO.IOException("Invalid response from reader: Got response to different command")

        ' See if the reader returned an error
        If rpPacket.Data.Length = 1 Then
            Dim eceErrorCode As ErrorCodeEnum = CType(rpPacket.Data(0), ErrorCodeEnum)

            If eceErrorCode <> ErrorCodeEnum.CommandSuccess Then
                ' Occurred
                Throw New ReaderException(eceErrorCode)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds A0, length, address, command, data, checksum. The length byte counts address,
    ''' command, data and checksum, so it is 3 + data length. A reset is A0 03 00 70 ED: the first
    ''' four bytes sum to &amp;H113, low byte &amp;H13, whose two's complement is &amp;HED.
    ''' </summary>
    Private Sub SendPacket(rpPacket As ReaderPacket)
        Dim abytBuffer As Byte() = New Byte(3 + 1 + If(rpPacket.Data?.Length, 0)) {}
        Dim chkChecksum As New Checksum()

        abytBuffer(0) = &HA0
        ' A payload over 252 bytes does not fit the length byte, and CByte throws
        ' OverflowException.
        abytBuffer(1) = CByte(3 + If(rpPacket.Data?.Length, 0))
        abytBuffer(2) = rpPacket.Address
        abytBuffer(3) = rpPacket.Command

        If rpPacket.Data IsNot Nothing AndAlso rpPacket.Data.Length > 0 Then
            Array.Copy(rpPacket.Data, 0, abytBuffer, 4, rpPacket.Data.Length)
        End If

        ' The checksum covers every byte before it, start byte and length included.
        chkChecksum.Add(abytBuffer, 0, abytBuffer.Length - 1)

        abytBuffer(abytBuffer.Length - 1) = chkChecksum.Result

        m_rcComms.Write(abytBuffer)
    End Sub

    ''' <summary>
    ''' Bytes before a start byte &amp;HA0 are discarded, which resynchronises after noise. The
    ''' length byte L then gives how many bytes follow: address, command, L - 3 data bytes and the
    ''' checksum.
    ''' </summary>
    Private Function ReceivePacket() As ReaderPacket
        Dim rpPacket As ReaderPacket
        Dim abytTemp As Byte()

        Dim chkChecksum As New Checksum()

        Do
            abytTemp = m_rcComms.Read(1, ReceiveTimeout)
        Loop While abytTemp.Length <= 0 OrElse abytTemp(0) <> &HA0

        chkChecksum.Add(abytTemp(0))

        abytTemp = m_rcComms.Read(1, ReceiveTimeout)

        chkChecksum.Add(abytTemp(0))

        Dim intDataLength As Integer = abytTemp(0)
        Dim abytBuffer As Byte() = m_rcComms.Read(intDataLength, ReceiveTimeout)

        chkChecksum.Add(abytBuffer, 0, abytBuffer.Length - 1)

        ' A reply whose checksum does not match throws rather than being skipped, so the next call
        ' starts scanning after it.
        If abytBuffer(abytBuffer.Length - 1) <> chkChecksum.Result Then Throw New IO.IOException("Checksum failure on packet received from device")

        If abytBuffer.Length > 3 Then
            ' For L = 5 the body is address, command, two data bytes and checksum, so two data
            ' bytes are copied starting at index 2.
            Dim abytData As Byte() = New Byte(abytBuffer.Length - 4) {}

            Array.Copy(abytBuffer, 2, abytData, 0, abytBuffer.Length - 3)

            rpPacket = New ReaderPacket(abytBuffer(0), CType(abytBuffer(1), CommandEnum), abytData)
        ElseIf abytBuffer.Length = 3 Then
            ' L = 3 means address, command and checksum only, giving an empty payload.
            rpPacket = New ReaderPacket(abytBuffer(0), CType(abytBuffer(1), CommandEnum), New Byte() {})
        Else
            Throw New IO.IOException("Packet received from device was too small to be valid")
        End If

        Return rpPacket
    End Function

    ''' <summary>
    ''' Running 8-bit sum of frame bytes; Result is its two's complement, so all frame bytes plus
    ''' the checksum add to zero modulo 256, and a sum of 0 gives 0.
    ''' </summary>
    Private Class Checksum

        Private m_intAccum As Integer

        Public ReadOnly Property Result As Byte
            Get
                Return CByte((Not m_intAccum And &HFF) + 1 And &HFF)
            End Get
        End Property

        Public Sub Add(bytValue As Byte)
            m_intAccum = (m_intAccum + bytValue) And &HFF
        End Sub

        Public Sub Add(abytBuffer As Byte())
            For intIndex As Integer = 0 To abytBuffer.Length - 1
                m_intAccum = (m_intAccum + abytBuffer(intIndex)) And &HFF
            Next
        End Sub

        Public Sub Add(abytBuffer As Byte(), intOffset As Integer, intLength As Integer)
            For intIndex As Integer = intOffset To intOffset + intLength - 1
                m_intAccum = (m_intAccum + abytBuffer(intIndex)) And &HFF
            Next
        End Sub
    End Class
#End Region

#Region "IDisposable Support"

    ''' <summary>
    ''' Disposes the connection and drops the reference, so any later member that uses the
    ''' connection throws; a second call does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not m_blnDisposed Then
            If disposing Then
                m_rcComms.Dispose()
                m_rcComms = Nothing
            End If

            m_blnDisposed = True
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
