''' <summary>
''' The outputs through the program's own classes: the keyboard wedge and the hotkey on the X
''' display, the Advantex TCP output and the file output.
''' </summary>
Public Class OutputTests
    Inherits SettingsFilesKept

    ''' <summary>
    ''' Tests expect this ID as "00000000000000000066" under a fresh clsSettings, and as the full
    ''' 24-digit hex string once TagOutputFormat is FormatHex.
    ''' </summary>
    Private Shared ReadOnly TAG_ID As Byte() = HexStringToBytes("E28011700000000000000042")

    ''' <summary>
    ''' A focused window with a text box, on the UI thread, into which the wedge types.
    ''' </summary>
    Private Shared Function ShowTarget(uiThread As UiThread) As TextBox
        Return uiThread.Invoke(
            Function()
                Dim fTarget As New Form() With {.Text = "Wedge target", .StartPosition = FormStartPosition.Manual, .Location = New Drawing.Point(300, 300), .Size = New Drawing.Size(400, 200)}
                Dim txtTarget As New TextBox() With {.Multiline = True, .AcceptsReturn = True, .Dock = DockStyle.Fill}
                fTarget.Controls.Add(txtTarget)
                fTarget.Show()
                fTarget.Activate()
                txtTarget.Focus()
                Return txtTarget
            End Function)
    End Function

    <Fact>
    Public Sub KeyboardOutputTypesTheTagWithPrefixAndSuffixIntoTheFocusedWindowAndNothingWhenOff()
        ' The wedge types "[" before the ID and the {CR} suffix after it, so a finished scan is
        ' the one line "[00000000000000000066" followed by a line break.
        modMain.Settings = New clsSettings() With {.TagPrefix = "[", .TagSuffix = "{CR}"}

        Using uiThread As New UiThread(), sekKeyboard As New ScanEmitterKeyboard()
            Dim txtTarget As TextBox = ShowTarget(uiThread)
            ' Clicked into, as a person would, since the display has no window manager to focus it.
            Thread.Sleep(500)
            XDo.Run("mousemove 500 400 click 1")
            ' Focused is read through Invoke because the control belongs to the UI thread; the
            ' click must land inside the text box at 300,300 to 700,500.
            Assert.True(DeviceProcess.WaitUntil(Function() uiThread.Invoke(Function() txtTarget.Focused), 5000))
            Thread.Sleep(1000)

            ' The line feed can only come from the suffix, so waiting for it means the whole
            ' prefix, ID and suffix have been typed; on failure the message shows the text typed
            ' so far.
            ApplicationMessenger.DispatchSharedTagScanned(TAG_ID, 0)
            Assert.True(DeviceProcess.WaitUntil(Function() uiThread.Invoke(Function() txtTarget.Text).Contains(vbLf), 10000), uiThread.Invoke(Function() txtTarget.Text))
            ' Carriage returns are stripped before comparing, so only the sequence "[", ID and
            ' line feed is checked, whatever line break the text box stores.
            Assert.Equal("[00000000000000000066" & vbLf, uiThread.Invoke(Function() txtTarget.Text.Replace(vbCr, "")))

            ' After keyboard output is switched off and the change is dispatched, a second scan
            ' must leave the text as it was. Nothing can be waited for, so the 1.5 s sleep gives
            ' any typing time to appear.
            modMain.Settings.EnableKeyboardOutput = False
            ApplicationMessenger.DispatchKeyboardOutputSettingsChanged()
            ApplicationMessenger.DispatchSharedTagScanned(TAG_ID, 0)
            Thread.Sleep(1500)
            Assert.Equal("[00000000000000000066" & vbLf, uiThread.Invoke(Function() txtTarget.Text.Replace(vbCr, "")))
        End Using
    End Sub

    <Fact>
    Public Sub TheHotkeyOnTheDisplayTogglesTheScannerAndRaisesScanParamsChanged()
        ' The first key press must turn EnableScanner off, so this test relies on a new
        ' clsSettings having the scanner on.
        modMain.Settings = New clsSettings()

        Using uiThread As New UiThread(), mrRecorder As New MessengerRecorder()
            ' HotkeyManager is created through Invoke and disposed through Run, so it is built and
            ' released on the thread with the message loop.
            Dim hmHotkeys As HotkeyManager = uiThread.Invoke(Function() New HotkeyManager())

            XDo.Run("key ctrl+shift+F12")
            Assert.True(DeviceProcess.WaitUntil(Function() mrRecorder.Events.Contains("ScanParamsChanged"), 5000))
            Assert.False(modMain.Settings.EnableScanner)

            XDo.Run("key ctrl+shift+F12")
            Assert.True(DeviceProcess.WaitUntil(Function() modMain.Settings.EnableScanner, 5000))

            uiThread.Run(Sub() hmHotkeys.Dispose())
        End Using
    End Sub

    <Fact>
    Public Sub AdvantexOutputServesTheTagsInRangeAsJsonToEachClient()
        ' FreePort releases the port it found, so the emitter can bind it just afterwards.
        Dim intPort As Integer = DeviceProcess.FreePort()
        modMain.Settings = New clsSettings() With {.EnableAdvantexOutput = True, .AdvantexListenPort = intPort, .AdvantexOutputRateMillis = 100}

        ' The reader manager reports the reader Idle, whatever status an earlier test left.
        Using rmManager As New ReaderManager(),
              seaAdvantex As New ScanEmitterAdvantex(),
              tcFirst As New TcpClient("127.0.0.1", intPort),
              tcSecond As New TcpClient("127.0.0.1", intPort)
            ' Clients may already have lines with an empty tag list; NextLineWithTags skips those
            ' until this one-tag list shows up.
            ApplicationMessenger.DispatchSharedTagListUpdated({New Tag(TAG_ID, 0)})
            Dim srSecond As New StreamReader(tcSecond.GetStream())

            Assert.Equal("{""tags"":[""00000000000000000066""],""status"":""Idle""}", NextLineWithTags(New StreamReader(tcFirst.GetStream())))
            ' Closing the first client and then reading from the second checks that a client
            ' leaving does not stop output to the others; 300 ms covers about three 100 ms output
            ' rounds.
            tcFirst.Close()
            Thread.Sleep(300)
            Assert.Equal("{""tags"":[""00000000000000000066""],""status"":""Idle""}", NextLineWithTags(srSecond))

            ' With Json and FormatHex, the line drops "status" and carries the 24-digit hex ID.
            ' Lines in the old format are read and discarded until the new one arrives.
            modMain.Settings.AdvantexDataFormat = AdvantexDataFormatEnum.Json
            modMain.Settings.TagOutputFormat = OutputFormatEnum.FormatHex
            ApplicationMessenger.DispatchAdvantexSettingsChanged()
            ApplicationMessenger.DispatchOutputFormatSettingsChanged()
            Assert.True(DeviceProcess.WaitUntil(Function() srSecond.ReadLine() = "{""tags"":[""E28011700000000000000042""]}", 5000))
        End Using
    End Sub

    ''' <summary>
    ''' Skips idle lines with no tags. At end of stream, ReadLine gives Nothing, which VB compares
    ''' as an empty string, so the loop ends and Nothing is returned, failing the caller's
    ''' Assert.Equal.
    ''' </summary>
    Private Shared Function NextLineWithTags(srReader As StreamReader) As String
        Dim strLine As String
        Do
            strLine = srReader.ReadLine()
        Loop While strLine = "{""tags"":[],""status"":""Idle""}"
        Return strLine
    End Function

    <Fact>
    Public Sub FileOutputAppendsTagsAsTheyArriveAndNothingWhileOff()
        ' GetTempFileName creates the file; deleting it leaves a unique path that does not exist,
        ' so the test sees the emitter create it.
        Dim strFile As String = Path.GetTempFileName()
        File.Delete(strFile)
        modMain.Settings = New clsSettings() With {.FileOutputEnable = True, .FileOutputFileName = strFile}

        Using sefFile As New ScanEmitterFile()
            ApplicationMessenger.DispatchSharedTagScanned(TAG_ID, 0)
            ' The exact content is compared, so a second write or another line ending fails the
            ' check.
            Assert.True(DeviceProcess.WaitUntil(Function() File.Exists(strFile) AndAlso File.ReadAllText(strFile) = "00000000000000000066" & vbLf, 3000))

            modMain.Settings.FileOutputEnable = False
            ApplicationMessenger.DispatchFileOutputSettingsChanged()
            ApplicationMessenger.DispatchSharedTagScanned(TAG_ID, 0)
            ' Nothing can be waited for after output is switched off, so the sleep gives a
            ' wrongful append time to show.
            Thread.Sleep(500)
            Assert.Equal("00000000000000000066" & vbLf, File.ReadAllText(strFile))
        End Using

        File.Delete(strFile)
    End Sub

End Class
