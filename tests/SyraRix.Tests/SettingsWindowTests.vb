''' <summary>
''' The settings window's save path and the settings password.
''' </summary>
Public Class SettingsWindowTests
    Inherits SettingsFilesKept

    <Fact>
    Public Sub SavingAChangeInEachGroupRaisesItsEventAndWritesTheFile()
        modMain.Settings = New clsSettings() With {.EnableAdvantexOutput = False}

        Using uiThread As New UiThread(), mrRecorder As New MessengerRecorder()
            Dim fSettings As frmSettings = uiThread.Invoke(
                Function()
                    Dim fNew As New frmSettings()
                    fNew.Show()
                    Return fNew
                End Function)

            ' One control in each settings group is changed on the UI thread, and SaveForm reports
            ' whether the save went through.
            Dim blnSaved As Boolean = uiThread.Invoke(
                Function()
                    fSettings.txtReaderHost.Text = "127.0.0.9"
                    fSettings.chkAntenna1.Checked = True
                    fSettings.cmbTagOutputFormat.SelectedItem = OutputFormatEnum.FormatHex
                    fSettings.txtTagPrefix.Text = "#"
                    fSettings.txtAdvantexListenPort.Text = "2048"
                    fSettings.chkFileOutputEnable.Checked = True
                    fSettings.txtFileOutputFileName.Text = "/tmp/tags.txt"
                    fSettings.cmbHotKeyKey.SelectedItem = Keys.F8
                    Return fSettings.SaveForm()
                End Function)

            Assert.True(blnSaved)
            ' Sorting makes the order in which the events are raised irrelevant.
            Assert.Equal({"AdvantexSettingsChanged", "ConnectionSettingsChanged", "FileOutputSettingsChanged", "HotKeyChanged", "KeyboardOutputSettingsChanged", "OutputFormatSettingsChanged", "ScanParamsChanged"},
                         mrRecorder.Events.OrderBy(Function(s) s).ToArray())

            ' Loading back from disk proves that the file was written, not just the shared
            ' settings.
            Dim csSaved As clsSettings = clsSettings.LoadSettings()
            Assert.Equal({"127.0.0.9", "True", "FormatHex", "#", "2048", "/tmp/tags.txt", "F8"},
                         {csSaved.ReaderHost, csSaved.AntennaEnabled(1), csSaved.TagOutputFormat, csSaved.TagPrefix, csSaved.AdvantexListenPort, csSaved.FileOutputFileName, csSaved.HotKeyKey}.Select(Function(o) o.ToString()).ToArray())

            ' A port that is not a number is refused and nothing is raised.
            mrRecorder.Events.Clear()
            ' Begin is used instead of Invoke because SaveForm then waits in a message box, and
            ' the test thread must stay free to close it.
            Dim arSave As IAsyncResult = uiThread.Begin(
                Function()
                    fSettings.txtReaderPort.Text = "twenty"
                    fSettings.txtReaderHost.Text = "127.0.0.10"
                    Return fSettings.SaveForm()
                End Function)
            ' Gives the message box time to open.
            Thread.Sleep(1500)
            ' The refusal's message box runs its own loop on the UI thread, which closes it here.
            uiThread.Begin(
                Function()
                    ' The forms are copied into an array first, since closing one changes
                    ' Application.OpenForms.
                    For Each fDialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) TypeOf f IsNot frmSettings).ToArray()
                        fDialog.Close()
                    Next
                    Return True
                End Function)
            ' Once the box is closed, SaveForm returns False.
            Assert.False(uiThread.End(Of Boolean)(arSave))
            Assert.Empty(mrRecorder.Events)
            ' The valid host change in the same refused save must not reach the shared settings
            ' either.
            Assert.Equal("127.0.0.9", modMain.Settings.ReaderHost)

            uiThread.Run(Sub() fSettings.Close())
        End Using
    End Sub

    <Fact>
    Public Sub ThePasswordDialogAcceptsOnlyTheRightPassword()
        ' The stored hash comes from the same HashPassword that CheckPassword is compared against.
        modMain.Settings = New clsSettings() With {.SettingsPasswordMD5 = frmSettingsPassword.HashPassword("open sesame")}

        Using fPassword As New frmSettingsPassword()
            ' A case difference and an empty entry must both be refused.
            For Each oCase In {New With {.Text = "open sesame", .Expected = True}, New With {.Text = "Open sesame", .Expected = False}, New With {.Text = "", .Expected = False}}
                ' The dialog is checked without being shown; its text box is set directly.
                fPassword.txtPassword.Text = oCase.Text
                Assert.Equal(oCase.Expected, fPassword.CheckPassword())
            Next
        End Using
    End Sub

End Class
