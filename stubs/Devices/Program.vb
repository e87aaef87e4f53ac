' Stand-ins for the devices that SyraRix talks to: the four RFID readers and the cordless
' scanner. Each is started by whoever runs it, who also gives the tags in range:
'   Devices.exe s8600 [--tcp PORT] [--serial PATH] [--discovery] [--antennas 0,1,2,3]
'                     [--firmware 1.2] [--temperature -5] [--tag HEX:ANTENNA]...
'   Devices.exe alien --port PORT --user NAME --password TEXT [--announce] [--tag HEX:ANTENNA]...
'   Devices.exe zebra [--port 5084] [--wsd] [--tag HEX:ANTENNA]...
'   Devices.exe intermec [--port 2189] [--tag HEX:ANTENNA]...
'   Devices.exe scanner (--tcp PORT | --serial PATH)
' Standard input changes the tags while it runs: "add HEX ANTENNA", "remove HEX", "clear". The
' scanner reads scans instead: a line of hex is sent as a scan, "raw TEXT" sends TEXT as it is,
' "drop" closes the connection. "READY" on standard output means it is listening.
Module Program

    Public ReadOnly Tags As New TagSet()

    Private m_dicOptions As New Dictionary(Of String, String)

    Public Function GetOption(strName As String, Optional strDefault As String = Nothing) As String
        Dim strValue As String = Nothing
        Return If(m_dicOptions.TryGetValue(strName, strValue), strValue, strDefault)
    End Function

    Function Main(astrArgs As String()) As Integer
        If astrArgs.Length = 0 Then
            Console.Error.WriteLine("usage: Devices.exe (s8600|alien|zebra|intermec|scanner) [options]; see Program.vb")
            Return 2
        End If

        For intIndex As Integer = 1 To astrArgs.Length - 1
            Dim strName As String = astrArgs(intIndex)
            Dim strValue As String = If(intIndex + 1 < astrArgs.Length AndAlso Not astrArgs(intIndex + 1).StartsWith("--"), astrArgs(intIndex + 1), "")
            If strValue <> "" Then intIndex += 1

            If strName = "--tag" Then
                Dim astrTag() As String = strValue.Split(":"c)
                Tags.Add(astrTag(0), CInt(astrTag(1)))
            Else
                m_dicOptions(strName) = strValue
            End If
        Next

        Dim aLineHandler As Action(Of String) = AddressOf Tags.Command

        Select Case astrArgs(0)
            Case "s8600" : S8600Device.Start()
            Case "alien" : AlienDevice.Start()
            Case "zebra" : ZebraDevice.Start()
            Case "intermec" : IntermecDevice.Start()
            Case "scanner" : aLineHandler = ScannerDevice.Start()
            Case Else
                Console.Error.WriteLine("unknown device: " & astrArgs(0))
                Return 2
        End Select

        Console.WriteLine("READY")

        Do
            Dim strLine As String = Console.ReadLine()
            If strLine Is Nothing Then Thread.Sleep(Timeout.Infinite)
            If strLine.Trim() <> "" Then aLineHandler(strLine.Trim())
        Loop
    End Function

    ''' <summary>
    ''' Accepts clients on 127.0.0.1 and serves each on its own thread.
    ''' </summary>
    Public Sub Listen(intPort As Integer, aServe As Action(Of TcpClient))
        Dim tlListener As New TcpListener(IPAddress.Loopback, intPort)
        ' A device restarted on its fixed port must not wait for the last run's closed connections.
        tlListener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        tlListener.Start()

        Dim tAccept As New Thread(
            Sub()
                Do
                    Dim tcClient As TcpClient = tlListener.AcceptTcpClient()
                    Dim tServe As New Thread(
                        Sub()
                            Try
                                aServe(tcClient)
                            Catch
                                ' The client went away.
                            Finally
                                tcClient.Close()
                            End Try
                        End Sub) With {.IsBackground = True}
                    tServe.Start()
                Loop
            End Sub) With {.IsBackground = True}
        tAccept.Start()
    End Sub

    ''' <summary>
    ''' Opens the serial line (at 115200 baud) and serves it on its own thread.
    ''' </summary>
    Public Sub ServeSerial(strPort As String, aServe As Action(Of Stream))
        Dim spPort As New IO.Ports.SerialPort(strPort, 115200)
        spPort.Open()
        Dim tSerial As New Thread(Sub() aServe(spPort.BaseStream)) With {.IsBackground = True}
        tSerial.Start()
    End Sub

    ''' <summary>
    ''' Writes the lines given for the tags in range every 100 ms while reporting is set, until
    ''' the client goes away.
    ''' </summary>
    Public Function StartReporting(swWriter As StreamWriter, mreReporting As ManualResetEvent, fLines As Func(Of IEnumerable(Of String))) As Thread
        Dim tReport As New Thread(
            Sub()
                Try
                    Do
                        mreReporting.WaitOne()
                        For Each strLine As String In fLines()
                            SyncLock swWriter
                                swWriter.WriteLine(strLine)
                            End SyncLock
                        Next
                        Thread.Sleep(100)
                    Loop
                Catch
                    ' The client went away.
                End Try
            End Sub) With {.IsBackground = True}
        tReport.Start()
        Return tReport
    End Function

End Module

''' <summary>
''' The tags in range, each with its antenna (0 to 3).
''' </summary>
Public Class TagSet
    Private ReadOnly m_dicTags As New Dictionary(Of String, Integer)

    Public Sub Add(strHex As String, intAntenna As Integer)
        SyncLock m_dicTags
            m_dicTags(strHex.ToUpperInvariant()) = intAntenna
        End SyncLock
    End Sub

    Public Function Snapshot() As KeyValuePair(Of String, Integer)()
        SyncLock m_dicTags
            Return m_dicTags.ToArray()
        End SyncLock
    End Function

    Public Sub Command(strLine As String)
        Dim astrFields() As String = strLine.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)

        SyncLock m_dicTags
            Select Case astrFields(0)
                Case "add" : Add(astrFields(1), CInt(astrFields(2)))
                Case "remove" : m_dicTags.Remove(astrFields(1).ToUpperInvariant())
                Case "clear" : m_dicTags.Clear()
                Case Else : Console.Error.WriteLine("unknown command: " & strLine)
            End Select
        End SyncLock
    End Sub
End Class
