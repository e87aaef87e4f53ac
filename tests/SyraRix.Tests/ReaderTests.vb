''' <summary>
''' Each reader through ReaderManager, as the program joins it, against its device stand-in.
''' </summary>
Public Class ReaderTests

    ''' <summary>
    ''' ScanCount looks a tag up by the hex of its bytes, as in "010203" for {1, 2, 3}, so these
    ''' constants are written in that form.
    ''' </summary>
    Private Const TAG_A As String = "E28011700000000000000A01"
    Private Const TAG_B As String = "E28011700000000000000B02"

    ''' <summary>
    ''' ReaderManager is built with no arguments, so the reader type, address, port, password,
    ''' antennas and tag lifetime it uses all come from the shared modMain.Settings replaced here,
    ''' which a second call replaces again.
    ''' </summary>
    Private Shared Function StartReader(rteType As ReaderTypeEnum, strHost As String, Optional intPort As Integer = 0, Optional strPassword As String = "password", Optional ablnAntennas As Boolean() = Nothing) As ReaderManager
        modMain.Settings = New clsSettings() With {.ReaderType = rteType, .ReaderHost = strHost, .ReaderPort = intPort, .ReaderPassword = strPassword, .TagLifetime = 1500}
        ' Exactly four entries are copied, so a passed array needs at least four; with none
        ' passed, all four antennas are on.
        Array.Copy(If(ablnAntennas, {True, True, True, True}), modMain.Settings.AntennaEnabled, 4)

        Dim rmManager As New ReaderManager()
        ' StartReader returns without waiting for a connection, so callers poll the recorder for
        ' statuses and scans.
        rmManager.StartReader()
        Return rmManager
    End Function

    ''' <summary>
    ''' Both tags arrive once each, and leave the list after the tag lifetime once the device no
    ''' longer sees them.
    ''' </summary>
    Private Shared Sub AssertTagsScannedOnceThenExpire(mrRecorder As MessengerRecorder, dpDevice As DeviceProcess)
        ' If neither tag arrives, the failure message lists every status the reader reported,
        ' which shows where the connection stopped.
        Assert.True(DeviceProcess.WaitUntil(Function() mrRecorder.ScanCount(TAG_A) > 0 AndAlso mrRecorder.ScanCount(TAG_B) > 0), String.Join("; ", mrRecorder.Statuses))
        ' The device keeps reporting both tags during this second, and that stays inside the 1500
        ' ms lifetime, so each must still have been scanned only once.
        Thread.Sleep(1000)
        Assert.Equal(1, mrRecorder.ScanCount(TAG_A))
        Assert.Equal(1, mrRecorder.ScanCount(TAG_B))
        Assert.Equal(2, mrRecorder.LastTagList.Length)

        ' With the device told to clear its tags, nothing refreshes them, and the list must empty
        ' once the 1500 ms lifetime has passed, well inside the 5000 ms wait.
        dpDevice.SendLine("clear")
        Assert.True(DeviceProcess.WaitUntil(Function() mrRecorder.LastTagList.Length = 0, 5000))
    End Sub

    <Fact>
    Public Sub AlienReaderScansTheTagsInRange()
        ' The same free port goes to the device process and to StartReader, so the two meet on it.
        Dim intPort As Integer = DeviceProcess.FreePort()

        ' The device's user and password match StartReader's default password; TAG_B sits on
        ' antenna 3, the last of the four enabled by default.
        Using dpDevice = DeviceProcess.Device($"alien --port {intPort} --user alien --password password --tag {TAG_A}:0 --tag {TAG_B}:3"),
              mrRecorder As New MessengerRecorder(),
              rmManager = StartReader(ReaderTypeEnum.Alien, "127.0.0.1", intPort)
            AssertTagsScannedOnceThenExpire(mrRecorder, dpDevice)
        End Using
    End Sub

    <Fact>
    Public Sub AlienReaderReportsWrongCredentialsMissingHostAndNothingListening()
        Dim intPort As Integer = DeviceProcess.FreePort()

        ' The device expects "secret", but every case below passes "wrong".
        Using dpDevice = DeviceProcess.Device($"alien --port {intPort} --user alien --password secret")
            ' A reachable device with the wrong password gives InvalidCredentials; an empty host
            ' gives ConfigurationRequired; a fresh free port with nothing listening gives
            ' FailedToConnect.
            For Each oCase In {New With {.Host = "127.0.0.1", .Port = intPort, .Status = ReaderStatusEnum.InvalidCredentials},
                               New With {.Host = "", .Port = intPort, .Status = ReaderStatusEnum.ConfigurationRequired},
                               New With {.Host = "127.0.0.1", .Port = DeviceProcess.FreePort(), .Status = ReaderStatusEnum.FailedToConnect}}
                Using mrRecorder As New MessengerRecorder(), rmManager = StartReader(ReaderTypeEnum.Alien, oCase.Host, oCase.Port, "wrong")
                    Assert.True(DeviceProcess.WaitUntil(Function() mrRecorder.HasStatus(oCase.Status), 10000), oCase.Status.ToString())
                    ' In none of these cases may the reader go on to report Scanning.
                    Assert.False(mrRecorder.HasStatus(ReaderStatusEnum.Scanning))
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ZebraReaderScansTheTagsInRange()
        ' No port is passed here, so ReaderPort stays 0, and the device command names no port
        ' either.
        Using dpDevice = DeviceProcess.Device($"zebra --tag {TAG_A}:0 --tag {TAG_B}:1"),
              mrRecorder As New MessengerRecorder(),
              rmManager = StartReader(ReaderTypeEnum.ZebraFX7500, "127.0.0.1")
            AssertTagsScannedOnceThenExpire(mrRecorder, dpDevice)
        End Using
    End Sub

    ''' <summary>
    ''' With nothing listening at the reader's address, each connect fails; the reader keeps
    ''' trying, and still stops when it is disposed.
    ''' </summary>
    <Fact>
    Public Sub ZebraAndIntermecReadersThatCannotConnectStillStop()
        For Each rteType As ReaderTypeEnum In {ReaderTypeEnum.ZebraFX7500, ReaderTypeEnum.IntermecIF2}
            Using mrRecorder As New MessengerRecorder()
                ' No device process is started, so every connect attempt fails.
                Dim rmManager As ReaderManager = StartReader(rteType, "127.0.0.1")
                Assert.True(DeviceProcess.WaitUntil(Function() mrRecorder.HasStatus(ReaderStatusEnum.Connecting), 5000))
                ' Leaves the reader time to fail and retry before it is stopped.
                Thread.Sleep(1500)
                ' Dispose runs on a task with a ten-second limit, so a stop that hangs fails the
                ' test instead of blocking it.
                Assert.True(Task.Run(Sub() rmManager.Dispose()).Wait(10000), rteType.ToString() & " did not stop")
                Assert.False(mrRecorder.HasStatus(ReaderStatusEnum.Scanning))
            End Using
        Next
    End Sub

    <Fact>
    Public Sub IntermecReaderScansTheTagsInRangeOnItsEnabledAntennasOnly()
        Const TAG_OFF As String = "E28011700000000000000C03"

        Using dpDevice = DeviceProcess.Device($"intermec --tag {TAG_A}:0 --tag {TAG_B}:2 --tag {TAG_OFF}:1"),
              mrRecorder As New MessengerRecorder(),
              rmManager = StartReader(ReaderTypeEnum.IntermecIF2, "127.0.0.1", ablnAntennas:={True, False, True, False})
            AssertTagsScannedOnceThenExpire(mrRecorder, dpDevice)
            Assert.Equal(0, mrRecorder.ScanCount(TAG_OFF))
        End Using
    End Sub

    <Fact>
    Public Sub S8600SerialReaderScansAndRecoversWhenItsDeviceComesBack()
        ' The recorder outlives both device processes, so scan counts carry over the restart
        ' below.
        Using spPair As New SerialPair(),
              mrRecorder As New MessengerRecorder()
            Using dpDevice = DeviceProcess.Device($"s8600 --serial {spPair.PortB} --tag {TAG_A}:0 --tag {TAG_B}:1"),
                  rmManager = StartReader(ReaderTypeEnum.RodinbellS8600Serial, spPair.PortA)
                AssertTagsScannedOnceThenExpire(mrRecorder, dpDevice)
                ' Ending the device process while the reader still holds its port must lead to
                ' GeneralError.
                dpDevice.Dispose()

                Assert.True(DeviceProcess.WaitUntil(Function() mrRecorder.HasStatus(ReaderStatusEnum.GeneralError), 20000))
                ' Clearing here makes the Scanning check below see only statuses reported after
                ' the device came back.
                mrRecorder.Statuses.Clear()

                Using dpBack = DeviceProcess.Device($"s8600 --serial {spPair.PortB} --tag {TAG_A}:3")
                    ' A second scan of TAG_A shows that the reader reconnected and that the tag,
                    ' expired meanwhile, was reported again.
                    Assert.True(DeviceProcess.WaitUntil(Function() mrRecorder.ScanCount(TAG_A) = 2, 30000))
                    Assert.True(mrRecorder.HasStatus(ReaderStatusEnum.Scanning))
                End Using
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AlienDiscoveryListsAReaderThatAnnouncesItself()
        Dim intPort As Integer = DeviceProcess.FreePort()

        Using dpDevice = DeviceProcess.Device($"alien --port {intPort} --user alien --password password --announce"),
              uiThread As New UiThread()
            Dim fDiscover As frmDiscoverAlienReader = uiThread.Invoke(
                Function()
                    Dim fNew As New frmDiscoverAlienReader()
                    fNew.Show()
                    Return fNew
                End Function)

            ' The list is read through the UI thread that owns the form.
            Assert.True(DeviceProcess.WaitUntil(Function() uiThread.Invoke(Function() fDiscover.lvReaders.Items.Count) > 0, 10000))
            ' Selecting the announced reader fills ReaderAddress and ReaderPort, which are checked
            ' next.
            uiThread.Run(Sub() fDiscover.lvReaders.Items(0).Selected = True)
            Assert.Equal("127.0.0.1", fDiscover.ReaderAddress)
            Assert.Equal(intPort, fDiscover.ReaderPort)
            uiThread.Run(Sub() fDiscover.Close())
        End Using
    End Sub

End Class
