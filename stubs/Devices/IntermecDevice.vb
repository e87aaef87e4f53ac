' Stand-in for the Intermec IF2 reader, a device (see Program.vb and the README).
''' <summary>
''' The Intermec reader: BRI-like lines over TCP. "ATTRIB ANTS=1,2" picks the antennas (counted
''' from 1), "READ" reports the tags in range on them as "EVT:TAG HEX" every 100 ms until
''' "READ STOP"; each command is answered "OK>".
''' </summary>
Module IntermecDevice

    Public Sub Start()
        Listen(CInt(GetOption("--port", "2189")), AddressOf Serve)
    End Sub

    Private Sub Serve(tcClient As TcpClient)
        Dim srReader As New StreamReader(tcClient.GetStream(), Encoding.ASCII)
        Dim swWriter As New StreamWriter(tcClient.GetStream(), Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
        Dim mreReading As New ManualResetEvent(False)
        Dim aintAntennas() As Integer = {1}

        Dim tReport As Thread = StartReporting(swWriter, mreReading, Function() Tags.Snapshot().Where(Function(t) aintAntennas.Contains(t.Value + 1)).Select(Function(t) "EVT:TAG " & t.Key))

        Do
            Dim strLine As String = srReader.ReadLine()
            If strLine Is Nothing Then Exit Do

            If strLine.StartsWith("ATTRIB ANTS=") Then aintAntennas = strLine.Substring(12).Split(","c).Select(Function(s) CInt(s)).ToArray()
            If strLine = "READ" Then mreReading.Set()
            If strLine = "READ STOP" Then mreReading.Reset()

            SyncLock swWriter
                swWriter.WriteLine("OK>")
            End SyncLock
        Loop

        tReport.Abort()
    End Sub

End Module
