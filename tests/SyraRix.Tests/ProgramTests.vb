''' <summary>
''' The program's start, and the rules that its jobs rest on.
''' </summary>
Public Class ProgramTests
    Inherits SettingsFilesKept

    ''' <summary>
    ''' Calls the reader base class's tag rules directly.
    ''' </summary>
    Private Class TestReader
        Inherits Reader

        Public Overrides Sub Begin()
        End Sub

        Public Sub Seen(abytTagID As Byte())
            OnTagSeen(abytTagID, 1)
        End Sub

        Public Sub LoopComplete()
            OnScanLoopComplete()
        End Sub
    End Class

    ''' <summary>
    ''' The program, started as its users start it, reads a burst of 31 tags from the Zebra stand-in
    ''' and a tag that comes later, writes them to its output file, beeps only when EnableBeep is on,
    ''' and keeps running until Exit is chosen in its tray menu. ALSA's default device is pointed at
    ''' a pipe, whose open waits until the test reads it: the burst's first sound waits there, and
    ''' the rest of the burst gets no sound of its own; once read, the later tag gets its sound.
    ''' The program's debug log (on its output) tells each sound asked for.
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub StartsUnderXvfbAndRunsUntilExitIsChosenInTheTrayMenu(blnBeep As Boolean)
        Dim strHome As String = Path.Combine(Path.GetTempPath(), "syrarix-home-" & Guid.NewGuid().ToString("N"))
        Dim strSound As String = Path.Combine(strHome, "played.pipe")
        Dim strTags As String = Path.Combine(strHome, "tags.txt")
        Directory.CreateDirectory(strHome)
        Process.Start("mkfifo", strSound).WaitForExit()
        File.WriteAllText(Path.Combine(strHome, ".asoundrc"), "pcm.!default { type file; slave.pcm ""null""; file """ & strSound & """; format ""raw"" }" & vbLf)

        Dim csSettings As New clsSettings() With {.ReaderType = ReaderTypeEnum.ZebraFX7500, .ReaderHost = "127.0.0.1", .EnableBeep = blnBeep,
            .EnableKeyboardOutput = False, .EnableAdvantexOutput = False, .FileOutputEnable = True, .FileOutputFileName = strTags}
        csSettings.AntennaEnabled(0) = True
        csSettings.SaveSettings()
        Dim strOldHome As String = Environment.GetEnvironmentVariable("HOME")
        Environment.SetEnvironmentVariable("HOME", strHome)
        Environment.SetEnvironmentVariable("MONO_TRACE_LISTENER", "Console.Out")
        Dim tPlayed As Task(Of Long) = Nothing

        Try
            Using dpDevice = DeviceProcess.Device("zebra" & String.Concat(Enumerable.Range(1, 31).Select(Function(i) " --tag E280117000000000000000" & i.ToString("X2") & ":0"))),
                  dpProgram As New DeviceProcess("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SyraRix.exe"), Nothing)
                Dim fSounds As Func(Of Integer) = Function() dpProgram.Output.Count(Function(l) l.Contains("Emitting scan beep"))
                Assert.True(DeviceProcess.WaitUntil(
                    Function()
                        Dim strWritten As String = If(File.Exists(strTags), File.ReadAllText(strTags), "")
                        Return Enumerable.Range(1, 31).All(Function(i) strWritten.Contains(i.ToString("D20")))
                    End Function, 20000), String.Join("; ", dpProgram.Output.Where(Function(l) Not l.Contains(" Debug "))))
                Thread.Sleep(2000)
                Assert.Equal(If(blnBeep, 1, 0), fSounds())

                If blnBeep Then
                    tPlayed = Task.Run(Function()
                                           Using fsPipe As New FileStream(strSound, FileMode.Open, FileAccess.Read), msPlayed As New MemoryStream()
                                               fsPipe.CopyTo(msPlayed)
                                               Return msPlayed.Length
                                           End Using
                                       End Function)
                    Thread.Sleep(1000)
                End If
                dpDevice.SendLine("add E28011700000000000000099 0")
                Assert.True(DeviceProcess.WaitUntil(Function() File.ReadAllText(strTags).Contains("00000000000000000153")))
                Thread.Sleep(1000)
                Assert.Equal(If(blnBeep, 2, 0), fSounds())
                Assert.False(dpProgram.HasExited, "the program ended")

                ' The tray icon is the first in the system tray at the top left; Exit is the
                ' menu's last item.
                Assert.True(DeviceProcess.WaitUntil(
                    Function()
                        XDo.Run("mousemove 14 10 click 3")
                        Thread.Sleep(1500)
                        XDo.Run("mousemove 70 102 click 1")
                        Return DeviceProcess.WaitUntil(Function() dpProgram.HasExited, 4000)
                    End Function, 60000), "the program did not exit from its tray menu")
            End Using

            ' The pipe ends when the program, on its way out, lets go of its sound device.
            If blnBeep Then Assert.True(tPlayed.Wait(10000) AndAlso tPlayed.Result > 0, "no sound played")
        Finally
            Environment.SetEnvironmentVariable("HOME", strOldHome)
            Environment.SetEnvironmentVariable("MONO_TRACE_LISTENER", Nothing)
            Directory.Delete(strHome, True)
        End Try
    End Sub

    ''' <summary>
    ''' Monitor... in the tray menu shows the tag monitor, which lives on the UI manager's thread,
    ''' with the tags in range and the log newest first; its log list scrolls (under Mono, a scroll
    ''' that another UI thread could answer waits for ever), and the menu hides the monitor again;
    ''' disposing the UI manager, as Exit does, disposes the monitor.
    ''' </summary>
    <Fact>
    Public Sub TheTrayMenuShowsTheTagMonitorWhoseLogScrollsAndHidesItAgain()
        modMain.Settings = New clsSettings()

        Using uiThread As New UiThread()
            Dim uimManager As UIManager = uiThread.Invoke(Function() New UIManager())
            Dim fMonitor As Form = Nothing
            Assert.True(ClickMonitorInTheTrayMenu(Function()
                                                      fMonitor = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = "Tag Monitor" AndAlso f.Visible)
                                                      Return fMonitor IsNot Nothing
                                                  End Function), "the monitor did not open from the tray menu")

            Dim lvTags As ListView = DirectCast(fMonitor.Controls.Find("lvTags", True)(0), ListView)
            Dim lbLog As ListBox = DirectCast(fMonitor.Controls.Find("ScreenLogListener1", True)(0), ListBox)
            ApplicationMessenger.DispatchSharedTagListUpdated({New Tag(HexStringToBytes("E28011700000000000000077"), 2)})
            For intLine As Integer = 1 To 100
                Valtatia.Logging.Log.LogInfo("ProgramTests", "line " & intLine)
            Next
            Valtatia.Logging.Log.LogInfo("ProgramTests", "the newest line")
            Assert.True(DeviceProcess.WaitUntil(Function() CBool(fMonitor.Invoke(Function() lvTags.Items.Count = 1 AndAlso lbLog.Items(0).ToString().EndsWith("the newest line"))), 5000))
            Assert.Equal({"E28011700000000000000077", "2"}, DirectCast(fMonitor.Invoke(Function() {lvTags.Items(0).Text, lvTags.Items(0).SubItems(1).Text}), String()))

            For Each intTop As Integer In {20, 40, 60, 10}
                Dim arScrolled As IAsyncResult = fMonitor.BeginInvoke(Sub() lbLog.TopIndex = intTop)
                Assert.True(arScrolled.AsyncWaitHandle.WaitOne(5000), "the log list hung in its scroll")
            Next
            Assert.NotEqual(0, CInt(fMonitor.Invoke(Function() lbLog.TopIndex)))

            Assert.True(ClickMonitorInTheTrayMenu(Function() Not fMonitor.Visible), "the monitor did not hide from the tray menu")
            uiThread.Run(Sub() uimManager.Dispose())
            Assert.True(fMonitor.IsDisposed, "the monitor is not disposed")
            Assert.True(lvTags.IsDisposed AndAlso lbLog.IsDisposed, "the monitor's lists are not disposed")
        End Using
    End Sub

    Private Shared Function ClickMonitorInTheTrayMenu(fDone As Func(Of Boolean)) As Boolean
        Return DeviceProcess.WaitUntil(
            Function()
                XDo.Run("mousemove 14 10 click 3")
                Thread.Sleep(1500)
                XDo.Run("mousemove 70 51 click 1")
                Return DeviceProcess.WaitUntil(fDone, 3000)
            End Function, 30000)
    End Function

    <Fact>
    Public Sub ATagSeenTwiceIsScannedOnceDecaysAndDropsOutAfterItsLifetime()
        modMain.Settings = New clsSettings()

        Using mrRecorder As New MessengerRecorder(), trReader As New TestReader() With {.TagLifetime = 600}
            trReader.Seen({1, 2, 3})
            trReader.Seen({1, 2, 3})
            trReader.LoopComplete()
            Assert.Equal(1, mrRecorder.ScanCount("010203"))
            Assert.Single(mrRecorder.LastTagList)

            Thread.Sleep(300)
            trReader.LoopComplete()
            Assert.InRange(mrRecorder.LastTagList(0).ExpireDecay, 0.2F, 0.7F)

            Thread.Sleep(400)
            trReader.LoopComplete()
            Assert.Empty(mrRecorder.LastTagList)

            trReader.Seen({1, 2, 3})
            Assert.Equal(2, mrRecorder.ScanCount("010203"))

            modMain.Settings.EnableScanner = False
            trReader.Seen({4, 5, 6})
            trReader.LoopComplete()
            Assert.Empty(mrRecorder.LastTagList)
            Assert.Equal(0, mrRecorder.ScanCount("040506"))
        End Using
    End Sub

    <Fact>
    Public Sub FormatsTagsAndTaggedStrings()
        Assert.Equal("00000000000000000001", FormatTag(HexStringToBytes("E28011700000000000000001"), OutputFormatEnum.Format16H20D))
        Assert.Equal("18446744073709551615", FormatTag(HexStringToBytes("E280FFFFFFFFFFFFFFFFFFFF"), OutputFormatEnum.Format16H20D))
        Assert.Equal("E28011700000000000000001", FormatTag(HexStringToBytes("E280 1170 0000 0000 0000 0001"), OutputFormatEnum.FormatHex))
        Assert.Equal("[" & vbTab & "x" & vbCr & "]", ParseTaggedString("[{TAB}x{CR}]"))
    End Sub

    <Fact>
    Public Sub SettingsAreSavedAndLoadedBackWithTheBackupUsedWhenTheMainFileIsUnreadable()
        Dim strMain As String = Path.Combine(clsSettings.AppDataPath, "settings.xml")
        Dim sdcsSerial As New ScanDeviceConfigSerial() With {.Name = "Cradle", .ComPort = "/dev/ttyS3", .BaudRate = 9600, .DataBits = 7,
            .Parity = IO.Ports.Parity.Even, .StopBits = IO.Ports.StopBits.Two, .RtsCts = True, .XOnXOff = True, .TXPower = 15}
        Dim csSaved As New clsSettings() With {.ReaderType = ReaderTypeEnum.ZebraFX7500, .ReaderHost = "10.1.2.3", .TagSuffix = "{TAB}", .HotKeyKey = Keys.F9}
        csSaved.AntennaEnabled(2) = True
        csSaved.ScanDevices.Add(sdcsSerial)
        csSaved.SaveSettings()

        ' Files that another program holds open for reading are still read, and a save that
        ' cannot write reports its error.
        Dim strBackup As String = Path.Combine(clsSettings.AppDataPath, "settings_backup.xml")
        Using fsMain As New FileStream(strMain, FileMode.Open, FileAccess.Read, FileShare.Read),
              fsBackup As New FileStream(strBackup, FileMode.Open, FileAccess.Read, FileShare.Read)
            Assert.Equal("10.1.2.3", clsSettings.LoadSettings().ReaderHost)
            Assert.ThrowsAny(Of IOException)(Sub() csSaved.SaveSettings())
        End Using

        For Each csLoaded As clsSettings In {clsSettings.LoadSettings(), CorruptMainFileAndLoad(strMain)}
            Assert.Equal(ReaderTypeEnum.ZebraFX7500, csLoaded.ReaderType)
            Assert.Equal("10.1.2.3", csLoaded.ReaderHost)
            Assert.Equal("{TAB}", csLoaded.TagSuffix)
            Assert.Equal(Keys.F9, csLoaded.HotKeyKey)
            Assert.Equal({False, False, True, False}, csLoaded.AntennaEnabled)
            Dim sdcsLoaded = Assert.IsType(Of ScanDeviceConfigSerial)(Assert.Single(csLoaded.ScanDevices))
            Assert.Equal({"Cradle", "/dev/ttyS3", "9600", "7", "Even", "Two", "True", "False", "True", "15"},
                         {sdcsLoaded.Name, sdcsLoaded.ComPort, sdcsLoaded.BaudRate, sdcsLoaded.DataBits, sdcsLoaded.Parity, sdcsLoaded.StopBits, sdcsLoaded.RtsCts, sdcsLoaded.DsrDtr, sdcsLoaded.XOnXOff, sdcsLoaded.TXPower}.Select(Function(o) o.ToString()).ToArray())
        Next
    End Sub

    Private Shared Function CorruptMainFileAndLoad(strMain As String) As clsSettings
        File.WriteAllText(strMain, "<Settings><ReaderHost>")
        Return clsSettings.LoadSettings()
    End Function

    <Fact>
    Public Sub StatisticsCountATagSeenThreeTimesAsOne()
        modMain.Settings = New clsSettings()

        Using uiThread As New UiThread()
            Dim smStats As StatsManager = uiThread.Invoke(Function() New StatsManager())

            For Each strTag As String In {"0102", "0102", "0102", "0304"}
                ApplicationMessenger.DispatchSharedTagScanned(HexStringToBytes(strTag), 0)
            Next
            ApplicationMessenger.DispatchSharedTagListUpdated({New Tag({1, 2}, 0)})

            Assert.Equal(2, smStats.TagsEmitted)
            Assert.Equal(1, smStats.TagsVisible)
            uiThread.Run(Sub() smStats.Dispose())
        End Using
    End Sub

End Class
