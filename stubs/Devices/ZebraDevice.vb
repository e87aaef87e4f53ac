' Stand-in for the Zebra FX7500 reader, a device (see Program.vb and the README).
''' <summary>
''' The Zebra reader: over TCP, "START" reports each tag in range as "TAG HEX ANTENNA" every
''' 100 ms until "STOP". With --wsd it answers WS-Discovery probes for the ISO 24791-3 contract.
''' </summary>
Module ZebraDevice

    Public Sub Start()
        Dim intPort As Integer = CInt(GetOption("--port", "5084"))

        Listen(intPort, AddressOf Serve)

        If GetOption("--wsd") IsNot Nothing Then WsDiscovery.Start(intPort)
    End Sub

    Private Sub Serve(tcClient As TcpClient)
        Dim srReader As New StreamReader(tcClient.GetStream(), Encoding.ASCII)
        Dim swWriter As New StreamWriter(tcClient.GetStream(), Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
        Dim mreReporting As New ManualResetEvent(False)

        swWriter.WriteLine("FX7500 Stand-in Reader")

        Dim tReport As Thread = StartReporting(swWriter, mreReporting, Function() Tags.Snapshot().Select(Function(t) String.Format("TAG {0} {1}", t.Key, t.Value)))

        Do
            Dim strLine As String = srReader.ReadLine()
            If strLine Is Nothing Then Exit Do
            If strLine = "START" Then mreReporting.Set()
            If strLine = "STOP" Then mreReporting.Reset()
        Loop

        tReport.Abort()
    End Sub

End Module
