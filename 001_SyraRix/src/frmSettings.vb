Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' Edits every setting. Saving applies the values, writes the settings file and raises, through
''' ApplicationMessenger, the event of each group that changed, so the running parts apply it.
''' </summary>
Public Class frmSettings

    ''' <summary>
    ''' Only its ReaderStatusUpdated event is handled here, to keep the status label current.
    ''' </summary>
    Private WithEvents m_amMessenger As New ApplicationMessenger

    ''' <summary>
    ''' A copy of the scanner list, so that Cancel leaves the saved list as it was.
    ''' </summary>
    Private m_lstScanDevices As List(Of ScanDeviceConfig)

    Private Sub frmSettings_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The form is filled from Settings each time it loads.
        Me.PopulateForm()
    End Sub

    Friend Sub PopulateForm()
        Me.cmbReaderType.Items.Clear()
        ' Items are boxed enum values, so assigning a Settings value to SelectedItem selects the
        ' equal item, and SaveForm casts SelectedItem straight back.
        Me.cmbReaderType.Items.AddRange([Enum].GetValues(GetType(ReaderTypeEnum)).Cast(Of Object)().ToArray())
        Me.cmbTagOutputFormat.Items.Clear()
        Me.cmbTagOutputFormat.Items.AddRange([Enum].GetValues(GetType(OutputFormatEnum)).Cast(Of Object)().ToArray())
        Me.cmbAdvantexDataFormat.Items.Clear()
        Me.cmbAdvantexDataFormat.Items.AddRange([Enum].GetValues(GetType(AdvantexDataFormatEnum)).Cast(Of Object)().ToArray())
        Me.cmbHotKeyKey.Items.Clear()
        ' Keeps only values without modifier bits. Distinct is needed because GetValues lists
        ' every name, so aliases such as Enter and Return, both 13, would otherwise appear twice.
        Me.cmbHotKeyKey.Items.AddRange([Enum].GetValues(GetType(Keys)).Cast(Of Keys)().Where(Function(k) (k And Keys.Modifiers) = 0).Distinct().Cast(Of Object)().ToArray())

        Me.cmbReaderType.SelectedItem = Settings.ReaderType
        Me.txtReaderHost.Text = Settings.ReaderHost
        Me.txtReaderPort.Text = Settings.ReaderPort.ToString()
        Me.txtReaderUsername.Text = Settings.ReaderUsername
        Me.txtReaderPassword.Text = Settings.ReaderPassword
        ' Clamped to the 0 to 100 percentage range before assignment, because NumericUpDown throws
        ' for a value outside its own limits.
        Me.nudAntennaPower.Value = Math.Min(Math.Max(Settings.AntennaPower, 0), 100)
        Me.chkAntenna0.Checked = Settings.AntennaEnabled(0)
        Me.chkAntenna1.Checked = Settings.AntennaEnabled(1)
        Me.chkAntenna2.Checked = Settings.AntennaEnabled(2)
        Me.chkAntenna3.Checked = Settings.AntennaEnabled(3)
        Me.txtTagLifetime.Text = Settings.TagLifetime.ToString()
        Me.chkEnableScanner.Checked = Settings.EnableScanner
        Me.chkEnableBeep.Checked = Settings.EnableBeep

        Me.cmbTagOutputFormat.SelectedItem = Settings.TagOutputFormat
        Me.txtTagPrefix.Text = Settings.TagPrefix
        Me.txtTagSuffix.Text = Settings.TagSuffix
        Me.chkEnableKeyboardOutput.Checked = Settings.EnableKeyboardOutput
        Me.txtInterCharacterDelay.Text = Settings.InterCharacterDelay.ToString()
        Me.txtInterScanDelay.Text = Settings.InterScanDelay.ToString()
        Me.chkEnableAdvantexOutput.Checked = Settings.EnableAdvantexOutput
        Me.txtAdvantexListenPort.Text = Settings.AdvantexListenPort.ToString()
        Me.txtAdvantexOutputRate.Text = Settings.AdvantexOutputRateMillis.ToString()
        Me.cmbAdvantexDataFormat.SelectedItem = Settings.AdvantexDataFormat
        Me.chkFileOutputEnable.Checked = Settings.FileOutputEnable
        Me.txtFileOutputFileName.Text = Settings.FileOutputFileName

        Me.chkHotKeyCtrl.Checked = Settings.HotKeyCtrl
        Me.chkHotKeyAlt.Checked = Settings.HotKeyAlt
        Me.chkHotKeyShift.Checked = Settings.HotKeyShift
        Me.chkHotKeyWin.Checked = Settings.HotKeyWin
        Me.cmbHotKeyKey.SelectedItem = Settings.HotKeyKey
        ' The check box only shows whether a hash is stored. The password box starts empty, and
        ' the stored hash is never shown.
        Me.chkSettingsPassword.Checked = Settings.SettingsPasswordMD5 IsNot Nothing AndAlso Settings.SettingsPasswordMD5.Length > 0
        Me.txtSettingsPassword.Text = String.Empty

        ' The XML round trip builds new config objects, so edits here change none of the objects
        ' in Settings.ScanDevices.
        Me.m_lstScanDevices = DevicesFromXml(DevicesToXml(Settings.ScanDevices))
        Me.ShowScanDevices()

        Me.lblStatus.Text = UIManager.CurrentScannerStatus
    End Sub

    ''' <summary>
    ''' Refuses, with a message, a value the program cannot use; otherwise applies and saves
    ''' everything and raises the event of each group that changed.
    ''' </summary>
    Friend Function SaveForm() As Boolean
        Dim intReaderPort, intTagLifetime, intInterCharacterDelay, intInterScanDelay, intAdvantexListenPort, intAdvantexOutputRate As Integer

        ' AndAlso stops at the first bad field, so the user sees one message with focus on that
        ' box. Both Advantex fields start at 1, while the reader port allows 0.
        If Not (Me.ReadNumber(Me.txtReaderPort, "reader port", 0, 65535, intReaderPort) AndAlso
                Me.ReadNumber(Me.txtTagLifetime, "tag lifetime", 0, Integer.MaxValue, intTagLifetime) AndAlso
                Me.ReadNumber(Me.txtInterCharacterDelay, "inter-character delay", 0, Integer.MaxValue, intInterCharacterDelay) AndAlso
                Me.ReadNumber(Me.txtInterScanDelay, "inter-scan delay", 0, Integer.MaxValue, intInterScanDelay) AndAlso
                Me.ReadNumber(Me.txtAdvantexListenPort, "Advantex listen port", 1, 65535, intAdvantexListenPort) AndAlso
                Me.ReadNumber(Me.txtAdvantexOutputRate, "Advantex output rate", 1, Integer.MaxValue, intAdvantexOutputRate)) Then
            Return False
        End If

        ' All checks run before anything is written to Settings, so a refused save changes
        ' nothing.
        If Me.chkFileOutputEnable.Checked AndAlso String.IsNullOrWhiteSpace(Me.txtFileOutputFileName.Text) Then
            MessageBox.Show(Me, "File output needs a file name.", "Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        ' Taken before any assignment so that each group can be compared once the new values are
        ' in.
        Dim astrBefore() As String = GroupSnapshots()

        ' With no item selected, CType gives the enum's zero value, which is its first member.
        Settings.ReaderType = CType(Me.cmbReaderType.SelectedItem, ReaderTypeEnum)
        Settings.ReaderHost = Me.txtReaderHost.Text
        Settings.ReaderPort = intReaderPort
        Settings.ReaderUsername = Me.txtReaderUsername.Text
        Settings.ReaderPassword = Me.txtReaderPassword.Text
        Settings.ScanDevices.Clear()
        ' A copy again, so that later edits in this window stay out of the saved list until saved.
        Settings.ScanDevices.AddRange(DevicesFromXml(DevicesToXml(Me.m_lstScanDevices)))

        Settings.AntennaPower = CInt(Me.nudAntennaPower.Value)
        Settings.AntennaEnabled(0) = Me.chkAntenna0.Checked
        Settings.AntennaEnabled(1) = Me.chkAntenna1.Checked
        Settings.AntennaEnabled(2) = Me.chkAntenna2.Checked
        Settings.AntennaEnabled(3) = Me.chkAntenna3.Checked
        Settings.TagLifetime = intTagLifetime
        Settings.EnableScanner = Me.chkEnableScanner.Checked
        Settings.EnableBeep = Me.chkEnableBeep.Checked

        Settings.TagOutputFormat = CType(Me.cmbTagOutputFormat.SelectedItem, OutputFormatEnum)
        Settings.TagPrefix = Me.txtTagPrefix.Text
        Settings.TagSuffix = Me.txtTagSuffix.Text
        Settings.EnableKeyboardOutput = Me.chkEnableKeyboardOutput.Checked
        Settings.InterCharacterDelay = intInterCharacterDelay
        Settings.InterScanDelay = intInterScanDelay
        Settings.EnableAdvantexOutput = Me.chkEnableAdvantexOutput.Checked
        Settings.AdvantexListenPort = intAdvantexListenPort
        Settings.AdvantexOutputRateMillis = intAdvantexOutputRate
        Settings.AdvantexDataFormat = CType(Me.cmbAdvantexDataFormat.SelectedItem, AdvantexDataFormatEnum)
        Settings.FileOutputEnable = Me.chkFileOutputEnable.Checked
        Settings.FileOutputFileName = Me.txtFileOutputFileName.Text

        Settings.HotKeyCtrl = Me.chkHotKeyCtrl.Checked
        Settings.HotKeyAlt = Me.chkHotKeyAlt.Checked
        Settings.HotKeyShift = Me.chkHotKeyShift.Checked
        Settings.HotKeyWin = Me.chkHotKeyWin.Checked
        Settings.HotKeyKey = CType(Me.cmbHotKeyKey.SelectedItem, Keys)

        ' An empty password box keeps the stored password; clearing the check box removes it.
        If Not Me.chkSettingsPassword.Checked Then
            ' Setting Nothing makes PopulateForm show the check box unchecked next time.
            Settings.SettingsPasswordMD5 = Nothing
        ElseIf Me.txtSettingsPassword.Text.Length > 0 Then
            ' Only the hash is stored.
            Settings.SettingsPasswordMD5 = frmSettingsPassword.HashPassword(Me.txtSettingsPassword.Text)
        End If

        ' The changes still take effect when the file cannot be written; the user is told.
        Try
            Settings.SaveSettings()
        Catch ex As Exception
            MessageBox.Show(Me, "The settings could not be saved: " & ex.Message, "Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' Snapshots are taken after the save attempt, so the events fire even when writing the
        ' file failed.
        Dim astrAfter() As String = GroupSnapshots()
        ' The order must match the texts of GroupSnapshots, since both arrays are read by the same
        ' index.
        Dim aDispatches() As Action = {
            AddressOf ApplicationMessenger.DispatchConnectionSettingsChanged,
            AddressOf ApplicationMessenger.DispatchScanParamsChanged,
            AddressOf ApplicationMessenger.DispatchOutputFormatSettingsChanged,
            AddressOf ApplicationMessenger.DispatchKeyboardOutputSettingsChanged,
            AddressOf ApplicationMessenger.DispatchAdvantexSettingsChanged,
            AddressOf ApplicationMessenger.DispatchFileOutputSettingsChanged,
            AddressOf ApplicationMessenger.DispatchHotKeyChanged}

        For intGroup As Integer = 0 To aDispatches.Length - 1
            ' If only the Advantex port changed, only index 4 differs and only
            ' DispatchAdvantexSettingsChanged runs. A save that changes nothing raises no event.
            If astrBefore(intGroup) <> astrAfter(intGroup) Then aDispatches(intGroup).Invoke()
        Next

        Return True
    End Function

    ''' <summary>
    ''' One text per group of settings, in the order of the dispatches in SaveForm; a group
    ''' changed when its text did.
    ''' </summary>
    Private Shared Function GroupSnapshots() As String()
        ' String.Join converts each value with ToString, so enums give their names and the antenna
        ' array gives text such as True,False,True,True. Devices compare by their XML, so a change
        ' to any serialized device field marks the connection group as changed.
        Return {
            String.Join("|", Settings.ReaderType, Settings.ReaderHost, Settings.ReaderPort, Settings.ReaderUsername, Settings.ReaderPassword, DevicesToXml(Settings.ScanDevices)),
            String.Join("|", Settings.AntennaPower, String.Join(",", Settings.AntennaEnabled), Settings.TagLifetime, Settings.EnableScanner, Settings.EnableBeep),
            String.Join("|", Settings.TagOutputFormat),
            String.Join("|", Settings.EnableKeyboardOutput, Settings.InterCharacterDelay, Settings.InterScanDelay, Settings.TagPrefix, Settings.TagSuffix),
            String.Join("|", Settings.EnableAdvantexOutput, Settings.AdvantexListenPort, Settings.AdvantexOutputRateMillis, Settings.AdvantexDataFormat),
            String.Join("|", Settings.FileOutputEnable, Settings.FileOutputFileName),
            String.Join("|", Settings.HotKeyCtrl, Settings.HotKeyAlt, Settings.HotKeyShift, Settings.HotKeyWin, Settings.HotKeyKey)}
    End Function

    Private Function ReadNumber(txtBox As TextBox, strName As String, intMin As Integer, intMax As Integer, ByRef intValue As Integer) As Boolean
        ' TryParse fails on empty text, on decimals such as 12.5 and on values beyond Integer. The
        ' limits are inclusive, so 65536 is refused for a port and 65535 is accepted.
        If Integer.TryParse(txtBox.Text, intValue) AndAlso intValue >= intMin AndAlso intValue <= intMax Then Return True

        MessageBox.Show(Me, String.Format("The {0} must be a whole number from {1} to {2}.", strName, intMin, intMax), "Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ' Focus goes to the box at fault so the user can correct it at once.
        txtBox.Focus()
        Return False
    End Function

    ''' <summary>
    ''' Built once and reused. The extra types let the list hold serial and Bluetooth configs, and
    ''' XmlSerializer throws on a config subtype that is not listed.
    ''' </summary>
    Private Shared ReadOnly ms_xsDevices As New XmlSerializer(GetType(List(Of ScanDeviceConfig)), {GetType(ScanDeviceConfigSerial), GetType(ScanDeviceConfigBluetooth)})

    Private Shared Function DevicesToXml(lstDevices As List(Of ScanDeviceConfig)) As String
        Using swWriter As New StringWriter()
            ms_xsDevices.Serialize(swWriter, lstDevices)
            Return swWriter.ToString()
        End Using
    End Function

    Private Shared Function DevicesFromXml(strXml As String) As List(Of ScanDeviceConfig)
        Using srReader As New StringReader(strXml)
            Return CType(ms_xsDevices.Deserialize(srReader), List(Of ScanDeviceConfig))
        End Using
    End Function

    Private Sub ShowScanDevices()
        Me.lstScanDevices.Items.Clear()
        For Each sdcConfig As ScanDeviceConfig In Me.m_lstScanDevices
            ' A ScanDeviceConfigSerial named Dock shows as Dock (Serial).
            Me.lstScanDevices.Items.Add(String.Format("{0} ({1})", sdcConfig.Name, sdcConfig.GetType().Name.Replace("ScanDeviceConfig", "")))
        Next
    End Sub

    Private Sub m_amMessenger_ReaderStatusUpdated(sender As Object, e As ReaderStatusEventArgs) Handles m_amMessenger.ReaderStatusUpdated
        ' The event may come from another thread, so the label is set through BeginInvoke on the
        ' UI thread. The update is skipped before the window handle exists.
        If Me.IsHandleCreated Then Me.BeginInvoke(New MethodInvoker(Sub() Me.lblStatus.Text = UIManager.ReaderStatusToString(e.ReaderStatus)))
    End Sub

    Private Sub cmbReaderType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbReaderType.SelectedIndexChanged
        ' Discovery exists only for Alien and ZebraFX7500 readers; with nothing selected the
        ' button is disabled.
        Me.butDiscover.Enabled = Me.cmbReaderType.SelectedItem IsNot Nothing AndAlso
            (CType(Me.cmbReaderType.SelectedItem, ReaderTypeEnum) = ReaderTypeEnum.Alien OrElse CType(Me.cmbReaderType.SelectedItem, ReaderTypeEnum) = ReaderTypeEnum.ZebraFX7500)
    End Sub

    Private Sub butDiscover_Click(sender As Object, e As EventArgs) Handles butDiscover.Click
        If CType(Me.cmbReaderType.SelectedItem, ReaderTypeEnum) = ReaderTypeEnum.Alien Then
            Using fDiscover As New frmDiscoverAlienReader()
                If fDiscover.ShowDialog(Me) = DialogResult.OK Then
                    Me.txtReaderHost.Text = fDiscover.ReaderAddress
                    Me.txtReaderPort.Text = fDiscover.ReaderPort.ToString()
                End If
            End Using
        Else
            Using fDiscover As New frmDiscoverZebraReader()
                ' The Zebra dialog supplies only an address, so the port box keeps its value.
                If fDiscover.ShowDialog(Me) = DialogResult.OK Then Me.txtReaderHost.Text = fDiscover.ReaderAddress
            End Using
        End If
    End Sub

    Private Sub butAddDevice_Click(sender As Object, e As EventArgs) Handles butAddDevice.Click
        Using fSelect As New frmSelectNewDevice()
            If fSelect.ShowDialog(Me) <> DialogResult.OK OrElse fSelect.Descriptor Is Nothing Then Return

            ' The device is created only to run its configuration dialog. Result waits for that
            ' task, and only the config outlives the Using block.
            Using dDevice As Device = CType(Activator.CreateInstance(fSelect.Descriptor.Type), Device)
                If dDevice.ConfigureDevice(Me).Result Then
                    Me.m_lstScanDevices.Add(dDevice.ScanDeviceConfig)
                    Me.ShowScanDevices()
                End If
            End Using
        End Using
    End Sub

    Private Sub butConfigureDevice_Click(sender As Object, e As EventArgs) Handles butConfigureDevice.Click
        Dim intIndex As Integer = Me.lstScanDevices.SelectedIndex

        If intIndex < 0 Then Return

        ' CreateScanDevice can return Nothing, which is checked below; Using accepts Nothing
        ' without error.
        Using dDevice As Device = CreateScanDevice(Me.m_lstScanDevices(intIndex))
            If dDevice IsNot Nothing AndAlso dDevice.ConfigureDevice(Me).Result Then
                ' Only the working copy changes; Settings sees it on the next successful SaveForm.
                Me.m_lstScanDevices(intIndex) = dDevice.ScanDeviceConfig
                Me.ShowScanDevices()
            End If
        End Using
    End Sub

    Private Sub butRemoveDevice_Click(sender As Object, e As EventArgs) Handles butRemoveDevice.Click
        If Me.lstScanDevices.SelectedIndex < 0 Then Return

        ' ShowScanDevices lists configs in list order, so the list box index addresses the same
        ' config.
        Me.m_lstScanDevices.RemoveAt(Me.lstScanDevices.SelectedIndex)
        Me.ShowScanDevices()
    End Sub

    Private Sub butOk_Click(sender As Object, e As EventArgs) Handles butOk.Click
        ' The window stays open when a value is refused.
        If Me.SaveForm() Then Me.Close()
    End Sub

    Private Sub butApply_Click(sender As Object, e As EventArgs) Handles butApply.Click
        ' Saves and keeps the window open for further edits.
        Me.SaveForm()
    End Sub

    Private Sub butCancel_Click(sender As Object, e As EventArgs) Handles butCancel.Click
        ' Closing discards unsaved edits, including those to the device list copy; values already
        ' applied stay saved.
        Me.Close()
    End Sub

End Class
