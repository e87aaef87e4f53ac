' Stand-in for the Rodinbell S8600 reader, a device (see Program.vb and the README).

''' <summary>
''' The S8600 reader: its framed binary protocol over TCP and a serial line, and the network
''' module's discovery on UDP port 50000 of 127.0.0.1.
''' </summary>
Module S8600Device

    Private Const MAX_OUTPUT_POWER As Byte = 33
    Private ReadOnly MAC As Byte() = {&H2, &H53, &H86, &H0, &H0, &H1}

    Private m_abytFirmware As Byte()
    Private m_intTemperature As Integer
    Private m_lstConnectedAntennas As List(Of Integer)

    Public Sub Start()
        Dim astrVersion() As String = GetOption("--firmware", "1.2").Split("."c)
        m_abytFirmware = {CByte(astrVersion(0)), CByte(astrVersion(1))}
        m_intTemperature = CInt(GetOption("--temperature", "25"))
        m_lstConnectedAntennas = GetOption("--antennas", "0,1,2,3").Split(","c).Select(Function(s) CInt(s)).ToList()

        Dim strTcpPort As String = GetOption("--tcp")
        If strTcpPort IsNot Nothing Then Listen(CInt(strTcpPort), Sub(tc) Serve(tc.GetStream()))

        Dim strSerial As String = GetOption("--serial")
        If strSerial IsNot Nothing Then
            ServeSerial(strSerial, AddressOf Serve)
        End If

        If GetOption("--discovery") IsNot Nothing Then StartDiscovery(If(strTcpPort, "4001"))
    End Sub

    Private Function ReadExactly(sStream As Stream, intCount As Integer) As Byte()
        Dim abytData(intCount - 1) As Byte
        Dim intRead As Integer

        Do While intRead < intCount
            Dim intNow As Integer = sStream.Read(abytData, intRead, intCount - intRead)
            If intNow <= 0 Then Throw New EndOfStreamException()
            intRead += intNow
        Loop

        Return abytData
    End Function

    Private Function Checksum(abytData As Byte(), intCount As Integer) As Byte
        Dim intSum As Integer
        For intIndex As Integer = 0 To intCount - 1
            intSum += abytData(intIndex)
        Next
        Return CByte((256 - (intSum And &HFF)) And &HFF)
    End Function

    Private Sub Reply(sStream As Stream, bytCommand As Byte, abytData As Byte())
        Dim abytFrame(abytData.Length + 4) As Byte
        abytFrame(0) = &HA0
        abytFrame(1) = CByte(abytData.Length + 3)
        abytFrame(2) = 0
        abytFrame(3) = bytCommand
        Array.Copy(abytData, 0, abytFrame, 4, abytData.Length)
        abytFrame(abytFrame.Length - 1) = Checksum(abytFrame, abytFrame.Length - 1)
        sStream.Write(abytFrame, 0, abytFrame.Length)
        sStream.Flush()
    End Sub

    ''' <summary>
    ''' Reads frames until the link closes; a frame with a bad checksum is dropped.
    ''' </summary>
    Private Sub Serve(sStream As Stream)
        ' The working antenna lives in each connection here, so every new TCP or serial link
        ' starts at antenna 0 and never sees another link's choice, while a real reader keeps one
        ' working antenna for the whole device.
        Dim intWorkingAntenna As Integer

        Try
            Do
                If ReadExactly(sStream, 1)(0) <> &HA0 Then Continue Do

                Dim bytLength As Byte = ReadExactly(sStream, 1)(0)
                Dim abytFrame(bytLength + 1) As Byte
                abytFrame(0) = &HA0
                abytFrame(1) = bytLength
                Array.Copy(ReadExactly(sStream, bytLength), 0, abytFrame, 2, bytLength)

                If Checksum(abytFrame, abytFrame.Length - 1) <> abytFrame(abytFrame.Length - 1) Then Continue Do

                Dim bytCommand As Byte = abytFrame(3)
                Dim abytData(bytLength - 4) As Byte
                Array.Copy(abytFrame, 4, abytData, 0, abytData.Length)

                Select Case bytCommand
                    Case &H70 ' Reset: no reply
                    Case &H72 : Reply(sStream, bytCommand, m_abytFirmware)
                    Case &H73 : Reply(sStream, bytCommand, {&H10})
                    Case &H74
                        If abytData(0) <= 3 Then intWorkingAntenna = abytData(0)
                        Reply(sStream, bytCommand, {CByte(If(abytData(0) <= 3, &H10, &H47))})
                    Case &H75 : Reply(sStream, bytCommand, {CByte(intWorkingAntenna)})
                    Case &H76 : Reply(sStream, bytCommand, {CByte(If(abytData(0) <= MAX_OUTPUT_POWER, &H10, &H48))})
                    Case &H7A : Reply(sStream, bytCommand, {CByte(If(abytData(0) <= 2, &H10, &H4B))})
                    Case &H7B : Reply(sStream, bytCommand, {CByte(If(m_intTemperature < 0, 0, 1)), CByte(Math.Abs(m_intTemperature))})
                    Case &H8B : Inventory(sStream, bytCommand, intWorkingAntenna)
                    Case Else : Reply(sStream, bytCommand, {&H11})
                End Select
            Loop
        Catch
            ' The link closed.
        End Try
    End Sub

    ''' <summary>
    ''' One reply per tag in range on the working antenna (antenna, PC, EPC, RSSI), then the
    ''' 7-byte end message (antenna, read rate, total reads); AntennaMissingError when nothing is
    ''' connected to it.
    ''' </summary>
    Private Sub Inventory(sStream As Stream, bytCommand As Byte, intAntenna As Integer)
        If Not m_lstConnectedAntennas.Contains(intAntenna) Then
            Reply(sStream, bytCommand, {&H22})
            Return
        End If

        Dim intCount As Integer

        For Each kvpTag In Tags.Snapshot().Where(Function(t) t.Value = intAntenna)
            Dim abytEpc() As Byte = Enumerable.Range(0, kvpTag.Key.Length \ 2).Select(Function(i) Convert.ToByte(kvpTag.Key.Substring(i * 2, 2), 16)).ToArray()
            Dim abytData(abytEpc.Length + 3) As Byte
            abytData(0) = CByte(intAntenna)
            abytData(1) = &H30
            abytData(2) = 0
            Array.Copy(abytEpc, 0, abytData, 3, abytEpc.Length)
            abytData(abytData.Length - 1) = &HC8 ' RSSI 72 with the top bit set
            Reply(sStream, bytCommand, abytData)
            intCount += 1
        Next

        Reply(sStream, bytCommand, {CByte(intAntenna), 0, CByte(intCount), 0, 0, 0, CByte(intCount)})
    End Sub

    ''' <summary>
    ''' Answers a search with the module's MAC and a get for that MAC with its ports: port 1 an
    ''' enabled TCP server on the TCP port, port 2 an enabled TCP client, which is not a server.
    ''' </summary>
    Private Sub StartDiscovery(strTcpPort As String)
        Dim ucClient As New UdpClient(New IPEndPoint(IPAddress.Loopback, 50000))
        Dim tDiscovery As New Thread(
            Sub()
                Do
                    Dim iepSender As New IPEndPoint(IPAddress.Any, 0)
                    Dim abytRequest() As Byte = ucClient.Receive(iepSender)
                    If abytRequest.Length < 30 Then Continue Do

                    Dim abytReply(284) As Byte
                    Array.Copy(abytRequest, abytReply, 16)
                    Array.Copy(MAC, 0, abytReply, 17, 6)

                    If abytRequest(16) = &H4 Then
                        abytReply(16) = &H84
                    ElseIf abytRequest(16) = &H2 AndAlso abytRequest.Skip(17).Take(6).SequenceEqual(MAC) Then
                        abytReply(16) = &H82
                        abytReply(29) = 74 + 2 * 65
                        Dim intPort As Integer = CInt(strTcpPort)
                        Dim intPort1 As Integer = 30 + 74
                        abytReply(intPort1 + 1) = 1
                        abytReply(intPort1 + 2) = 0
                        abytReply(intPort1 + 4) = CByte(intPort And &HFF)
                        abytReply(intPort1 + 5) = CByte(intPort >> 8)
                        Dim intPort2 As Integer = intPort1 + 65
                        abytReply(intPort2 + 1) = 1
                        abytReply(intPort2 + 2) = 1
                        abytReply(intPort2 + 4) = CByte((intPort + 1) And &HFF)
                        abytReply(intPort2 + 5) = CByte((intPort + 1) >> 8)
                    Else
                        Continue Do
                    End If

                    ucClient.Send(abytReply, abytReply.Length, iepSender)
                Loop
            End Sub) With {.IsBackground = True}
        tDiscovery.Start()
    End Sub

End Module
