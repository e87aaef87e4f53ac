Imports Valtatia.RodinbellS8600

''' <summary>
''' The S8600 library's jobs through its public calls, against the reader stand-in.
''' </summary>
Public Class S8600LibraryTests

    Private Shared Function Connect(intPort As Integer) As S8600Reader
        ' The two-second receive timeout makes a reply that never comes fail the test instead of
        ' hanging it.
        Dim srReader As New S8600Reader(New IPEndPoint(IPAddress.Loopback, intPort)) With {.ReceiveTimeout = TimeSpan.FromSeconds(2)}
        srReader.Connect()
        Return srReader
    End Function

    <Fact>
    Public Sub InventoryOverTcpReportsEachTagWithItsAntennaAndSkipsAMissingAntenna()
        Dim intPort As Integer = DeviceProcess.FreePort()

        ' The device has only antennas 0 to 2, so the third tag, on antenna 3, must not be
        ' reported.
        Using dpDevice = DeviceProcess.Device($"s8600 --tcp {intPort} --antennas 0,1,2 --tag E28011700000000000000001:0 --tag E28011700000000000000002:2 --tag E28011700000000000000003:3"),
              srReader = Connect(intPort)
            Dim lstTags As New List(Of Valtatia.RodinbellS8600.Tag)
            ' The checks right after PerformInventory rely on every TagDiscovered event being
            ' raised before that call returns.
            AddHandler srReader.TagDiscovered, Sub(s, e) lstTags.Add(e.Tag)

            srReader.PerformInventory(AntennaEnum.AllAntennas)

            ' Order counts here: the tags must arrive in this order, each with its antenna.
            Assert.Equal({"E28011700000000000000001@0", "E28011700000000000000002@2"}, lstTags.Select(Function(t) BytesToHexString(t.TagEPC) & "@" & t.AntennaIndex).ToArray())
            Assert.Equal(72, CInt(lstTags(0).Rssi))
        End Using
    End Sub

    <Fact>
    Public Sub ConnectsOverASerialLine()
        Using spPair As New SerialPair(),
              dpDevice = DeviceProcess.Device($"s8600 --serial {spPair.PortB} --firmware 2.5"),
              srReader As New S8600Reader(spPair.PortA, 115200)
            srReader.Connect()

            Assert.Equal(New Version(2, 5), srReader.GetFirmwareVersion())
        End Using
    End Sub

    <Fact>
    Public Sub ReadsFirmwareVersionAndTemperature()
        Dim intPort As Integer = DeviceProcess.FreePort()

        Using dpDevice = DeviceProcess.Device($"s8600 --tcp {intPort} --firmware 1.7 --temperature -5"),
              srReader = Connect(intPort)
            Assert.Equal(New Version(1, 7), srReader.GetFirmwareVersion())
            Assert.Equal(-5D, srReader.GetReaderTemperature())
        End Using

        ' The same port serves again once the first device process has ended, this time with no
        ' firmware given.
        Using dpDevice = DeviceProcess.Device($"s8600 --tcp {intPort} --temperature 31"),
              srReader = Connect(intPort)
            Assert.Equal(31D, srReader.GetReaderTemperature())
        End Using
    End Sub

    <Fact>
    Public Sub AStatusReplyBecomesReaderExceptionWithItsCodeAndText()
        Dim intPort As Integer = DeviceProcess.FreePort()

        Using dpDevice = DeviceProcess.Device($"s8600 --tcp {intPort}"),
              srReader = Connect(intPort)
            ' A power of 30 is accepted; 40 makes the device answer with an error status, which
            ' must surface as ReaderException with that code and text.
            srReader.SetOutputPower(30)
            Dim reError = Assert.Throws(Of ReaderException)(Sub() srReader.SetOutputPower(40))

            Assert.Equal(ErrorCodeEnum.ParameterInvalidOutputPowerOutOfRange, reError.ErrorCode)
            Assert.Equal("Invalid parameter: output power out of range", reError.Message)
        End Using
    End Sub

    <Fact>
    Public Sub DiscoveryReportsOnlyEnabledTcpServerPorts()
        Dim intPort As Integer = DeviceProcess.FreePort()
        Dim lstFound As New List(Of IPEndPoint)

        Using dpDevice = DeviceProcess.Device($"s8600 --tcp {intPort} --discovery")
            Dim sdDiscovery As New S8600Discovery(IPAddress.Loopback, IPAddress.Loopback)
            AddHandler sdDiscovery.DeviceDiscovered, Sub(s, e) lstFound.Add(e.Endpoint)
            sdDiscovery.SendDiscoveryProbe()

            Assert.True(DeviceProcess.WaitUntil(Function() lstFound.Count > 0, 5000))
            ' Waiting after the first reply lets any further replies arrive, so the exact match
            ' below also catches extra or disabled ports.
            Thread.Sleep(500)
            Assert.Equal({New IPEndPoint(IPAddress.Loopback, intPort)}, lstFound.ToArray())
        End Using
    End Sub

    ''' <summary>
    ''' A reader that answers the address command, then sends the given frame to the next
    ''' request.
    ''' </summary>
    Private Shared Function FakeReader(abytSecondReply As Byte()) As Integer
        ' Port 0 lets the system choose a free port, which is read back on return.
        Dim tlListener As New TcpListener(IPAddress.Loopback, 0)
        tlListener.Start()
        ' As a background thread, the server cannot keep the test process alive if no client ever
        ' connects.
        Dim tServe As New Thread(
            Sub()
                Using tcClient = tlListener.AcceptTcpClient()
                    Dim nsStream = tcClient.GetStream()
                    Dim abytBuffer(63) As Byte
                    ' The first request is answered with a fixed frame, whatever it holds.
                    nsStream.Read(abytBuffer, 0, 64)
                    nsStream.Write({&HA0, 4, 0, &H73, &H10, &HD9}, 0, 6)
                    nsStream.Read(abytBuffer, 0, 64)
                    nsStream.Write(abytSecondReply, 0, abytSecondReply.Length)
                    ' Holding the connection open for a moment lets the client read the reply
                    ' before the socket closes.
                    Thread.Sleep(500)
                End Using
                ' The listener stops after one client, so each call serves a single connection.
                tlListener.Stop()
            End Sub) With {.IsBackground = True}
        tServe.Start()
        Return CType(tlListener.LocalEndpoint, IPEndPoint).Port
    End Function

    <Fact>
    Public Sub ABadChecksumOrAReplyToAnotherCommandIsRefused()
        ' Connect uses the first exchange, so this frame answers GetFirmwareVersion and is refused
        ' for its checksum.
        Using srReader = Connect(FakeReader({&HA0, 5, 0, &H72, 1, 2, &H00}))
            Assert.Contains("Checksum", Assert.Throws(Of IOException)(Sub() srReader.GetFirmwareVersion()).Message)
        End Using

        ' This frame is refused because it answers a different command than the one sent.
        Using srReader = Connect(FakeReader({&HA0, 5, 0, &H7B, 1, 20, &HCB}))
            Assert.Contains("different command", Assert.Throws(Of IOException)(Sub() srReader.GetFirmwareVersion()).Message)
        End Using
    End Sub

End Class
