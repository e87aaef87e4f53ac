''' <summary>
''' The cordless scanners, opened as the program opens them, against the scanner stand-in.
''' </summary>
Public Class ScannerTests

    Private Const EPC As String = "E28011700000000000000077"

    <Fact>
    Public Sub BluetoothScannerDeliversScansIgnoresMalformedOnesAndReconnectsWhenTheLinkDrops()
        Dim intPort As Integer = DeviceProcess.FreePort()
        ' The variable holds the configured MAC, written without colons, with the name and the
        ' port the scanner process listens on.
        Environment.SetEnvironmentVariable("BLUETOOTH_RADIO", $"0011223344AA,Cradle,{intPort}")
        modMain.Settings = New clsSettings()

        Using dpScanner = DeviceProcess.Device($"scanner --tcp {intPort}"),
              mrRecorder As New MessengerRecorder(),
              dDevice As Device = CreateScanDevice(New ScanDeviceConfigBluetooth() With {.Name = "Cradle", .BluetoothMac = "00:11:22:33:44:AA", .TXPower = 20})
            Assert.IsType(Of DeviceBluetooth)(dDevice)
            dDevice.OpenDevice()
            ' Opening must send the inventory command carrying the configured TXPower of 20.
            Assert.True(dpScanner.WaitForOutput("COMMAND .iv -n -o 20"))

            ' A line with non-hex characters and a line that is too short must both be dropped, so
            ' only the valid EPC counts.
            dpScanner.SendLine("raw EP: E2801170ZZ0000000000007")
            dpScanner.SendLine("raw EP: E280117000")
            dpScanner.SendLine(EPC)
            Assert.True(DeviceProcess.WaitUntil(Function() mrRecorder.ScanCount(EPC) = 1, 5000))
            ' Single also proves that no malformed line became a scan; 12 bytes are the 24 hex
            ' digits of EPC.
            Assert.Equal(12, mrRecorder.Scans.Single().Length)

            dpScanner.SendLine("drop")
            ' A reconnect shows as a second CONNECTED line from the scanner; up to 40 seconds are
            ' allowed for it.
            Assert.True(DeviceProcess.WaitUntil(Function() dpScanner.Output.Count(Function(l) l = "CONNECTED") = 2, 40000), "no reconnect")
            dpScanner.SendLine(EPC)
            Assert.True(DeviceProcess.WaitUntil(Function() mrRecorder.ScanCount(EPC) = 2, 5000))

            dDevice.CloseDevice()
        End Using
    End Sub

    <Fact>
    Public Sub SerialScannerDeliversScans()
        modMain.Settings = New clsSettings()

        Using spPair As New SerialPair(),
              dpScanner = DeviceProcess.Device($"scanner --serial {spPair.PortB}"),
              mrRecorder As New MessengerRecorder(),
              dDevice As Device = CreateScanDevice(New ScanDeviceConfigSerial() With {.Name = "Cradle", .ComPort = spPair.PortA, .TXPower = 25})
            Assert.IsType(Of DeviceSerial)(dDevice)
            dDevice.OpenDevice()
            ' TXPower 25 must reach the serial scanner in its inventory command; on failure, all
            ' the scanner's output is shown.
            Assert.True(dpScanner.WaitForOutput("COMMAND .iv -n -o 25"), String.Join("; ", dpScanner.Output))

            ' This truncated line must be ignored.
            dpScanner.SendLine("raw EP: E28011700")
            dpScanner.SendLine(EPC)
            Assert.True(DeviceProcess.WaitUntil(Function() mrRecorder.ScanCount(EPC) = 1, 5000), "no scan")
            Assert.Equal(12, mrRecorder.Scans.Single().Length)

            dDevice.CloseDevice()
        End Using
    End Sub

End Class
