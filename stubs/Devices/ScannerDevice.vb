' Stand-in for the cordless scanner, a device (see Program.vb and the README).

''' <summary>
''' The cordless scanner: lines ending in CR over TCP (behind the Bluetooth stand-in) or a serial
''' line. It answers ".ss" with a "SW: " line, takes ".iv -n -o N", and sends each scan given on
''' standard input as "EP: " and the hex digits.
''' </summary>
Module ScannerDevice

    Private m_sLink As Stream
    Private ReadOnly m_objLock As New Object()

    ''' <summary>
    ''' Returns the handler of standard input's lines.
    ''' </summary>
    Public Function Start() As Action(Of String)
        Dim strSerial As String = GetOption("--serial")

        If strSerial IsNot Nothing Then
            ServeSerial(strSerial, AddressOf Serve)
        Else
            Listen(CInt(GetOption("--tcp", "7001")), Sub(tc) Serve(tc.GetStream()))
        End If

        Return AddressOf OnInput
    End Function

    Private Sub Send(strLine As String)
        Dim abytLine() As Byte = Encoding.ASCII.GetBytes(strLine & vbCrLf)

        SyncLock m_objLock
            If m_sLink Is Nothing Then
                Console.Error.WriteLine("no link: " & strLine)
            Else
                m_sLink.Write(abytLine, 0, abytLine.Length)
                m_sLink.Flush()
            End If
        End SyncLock
    End Sub

    Private Sub OnInput(strLine As String)
        Try
            If strLine = "drop" Then
                SyncLock m_objLock
                    m_sLink?.Close()
                    m_sLink = Nothing
                End SyncLock
            ElseIf strLine.StartsWith("raw ") Then
                Send(strLine.Substring(4))
            Else
                Send("EP: " & strLine.ToUpperInvariant())
            End If
        Catch ex As Exception
            Console.Error.WriteLine(ex.Message)
        End Try
    End Sub

    Private Sub Serve(sLink As Stream)
        SyncLock m_objLock
            m_sLink = sLink
        End SyncLock
        Console.WriteLine("CONNECTED")

        Dim sbLine As New StringBuilder()

        Do
            Dim intByte As Integer = sLink.ReadByte()
            If intByte < 0 Then Exit Do

            If intByte = 13 Then
                Dim strCommand As String = sbLine.ToString().Trim()
                sbLine.Clear()
                Console.WriteLine("COMMAND " & strCommand)
                If strCommand = ".ss" Then Send("SW: Stand-in 1.0")
            Else
                sbLine.Append(ChrW(intByte))
            End If
        Loop
    End Sub

End Module
