' Stand-in for the Alien reader, a device (see Program.vb and the README).
''' <summary>
''' The Alien reader: a text command line over TCP that checks the user name and password it was
''' started with, and heartbeat datagrams to 127.0.0.1:3988 with --announce.
''' </summary>
Module AlienDevice

    Public Sub Start()
        Dim intPort As Integer = CInt(GetOption("--port", "23"))

        Listen(intPort, AddressOf Serve)

        If GetOption("--announce") IsNot Nothing Then
            Dim tAnnounce As New Thread(
                Sub()
                    Using ucClient As New UdpClient()
                        Dim abytHeartbeat() As Byte = Encoding.ASCII.GetBytes(String.Format(
                            "<Alien-RFID-Reader-Heartbeat><ReaderName>Alien Stand-in</ReaderName><ReaderVersion>Stand-in 1.0</ReaderVersion><IPAddress>127.0.0.1</IPAddress><CommandPort>{0}</CommandPort></Alien-RFID-Reader-Heartbeat>", intPort))
                        Do
                            ucClient.Send(abytHeartbeat, abytHeartbeat.Length, New IPEndPoint(IPAddress.Loopback, 3988))
                            Thread.Sleep(1000)
                        Loop
                    End Using
                End Sub) With {.IsBackground = True}
            tAnnounce.Start()
        End If
    End Sub

    Private Sub Serve(tcClient As TcpClient)
        Dim srReader As New StreamReader(tcClient.GetStream(), Encoding.ASCII)
        Dim swWriter As New StreamWriter(tcClient.GetStream(), Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
        Dim dicValues As New Dictionary(Of String, String) From {{"MaxAntenna", "3"}, {"AntennaSequence", "0"}, {"TagListFormat", "Text"}}
        Dim blnLoggedIn As Boolean

        swWriter.WriteLine("Alien Stand-in Reader")

        Do
            Dim strLine As String = srReader.ReadLine()
            If strLine Is Nothing Then Return

            Dim astrWords() As String = strLine.Split(" "c)

            If astrWords(0) = "login" Then
                blnLoggedIn = astrWords.Length = 3 AndAlso astrWords(1) = GetOption("--user") AndAlso astrWords(2) = GetOption("--password")
                swWriter.WriteLine(If(blnLoggedIn, "OK", "Error: Invalid username or password"))
            ElseIf Not blnLoggedIn Then
                swWriter.WriteLine("Error: Not logged in")
            ElseIf astrWords(0) = "set" AndAlso strLine.Contains("=") Then
                Dim strName As String = strLine.Substring(4, strLine.IndexOf("=") - 4).Trim()
                dicValues(strName) = strLine.Substring(strLine.IndexOf("=") + 1).Trim()
                swWriter.WriteLine(strName & " = " & dicValues(strName))
            ElseIf strLine = "get TagList" Then
                ' TagListFormat is stored but ignored, so the list always comes back as XML. The
                ' Alien reader instead answers in the format that TagListFormat names.
                swWriter.WriteLine("TagList = " & TagListXml(dicValues("AntennaSequence")))
            ElseIf astrWords(0) = "get" AndAlso dicValues.ContainsKey(strLine.Substring(4)) Then
                swWriter.WriteLine(strLine.Substring(4) & " = " & dicValues(strLine.Substring(4)))
            Else
                swWriter.WriteLine("Error: Unknown command")
            End If
        Loop
    End Sub

    ''' <summary>
    ''' The tags in range on the antennas of the sequence, each ID in groups of four digits as the
    ''' reader writes them.
    ''' </summary>
    Private Function TagListXml(strSequence As String) As String
        Dim astrAntennas() As String = strSequence.Split(","c)
        Dim sbXml As New StringBuilder("<Alien-RFID-Tag-List>")

        For Each kvpTag In Tags.Snapshot().Where(Function(t) astrAntennas.Contains(t.Value.ToString()))
            Dim strID As String = String.Join(" ", Enumerable.Range(0, (kvpTag.Key.Length + 3) \ 4).Select(Function(i) kvpTag.Key.Substring(i * 4, Math.Min(4, kvpTag.Key.Length - i * 4))))
            sbXml.AppendFormat("<Alien-RFID-Tag><TagID>{0}</TagID><Antenna>{1}</Antenna></Alien-RFID-Tag>", strID, kvpTag.Value)
        Next

        Return sbXml.Append("</Alien-RFID-Tag-List>").ToString()
    End Function

End Module
