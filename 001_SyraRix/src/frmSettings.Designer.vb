<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If m_amMessenger IsNot Nothing Then
                    m_amMessenger.Dispose()
                    m_amMessenger = Nothing
                End If
                If components IsNot Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Each tab is a two-column table: a label, then its control. A check box or button takes
    'its own text and leaves the label column empty.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tcSettings = New System.Windows.Forms.TabControl()
        Me.tabReader = New System.Windows.Forms.TabPage()
        Me.tlpReader = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbReaderType = New System.Windows.Forms.ComboBox()
        Me.txtReaderHost = New System.Windows.Forms.TextBox()
        Me.butDiscover = New System.Windows.Forms.Button()
        Me.txtReaderPort = New System.Windows.Forms.TextBox()
        Me.txtReaderUsername = New System.Windows.Forms.TextBox()
        Me.txtReaderPassword = New System.Windows.Forms.TextBox()
        Me.nudAntennaPower = New System.Windows.Forms.NumericUpDown()
        Me.chkAntenna0 = New System.Windows.Forms.CheckBox()
        Me.chkAntenna1 = New System.Windows.Forms.CheckBox()
        Me.chkAntenna2 = New System.Windows.Forms.CheckBox()
        Me.chkAntenna3 = New System.Windows.Forms.CheckBox()
        Me.txtTagLifetime = New System.Windows.Forms.TextBox()
        Me.chkEnableScanner = New System.Windows.Forms.CheckBox()
        Me.chkEnableBeep = New System.Windows.Forms.CheckBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.tabOutput = New System.Windows.Forms.TabPage()
        Me.tlpOutput = New System.Windows.Forms.TableLayoutPanel()
        Me.cmbTagOutputFormat = New System.Windows.Forms.ComboBox()
        Me.txtTagPrefix = New System.Windows.Forms.TextBox()
        Me.txtTagSuffix = New System.Windows.Forms.TextBox()
        Me.chkEnableKeyboardOutput = New System.Windows.Forms.CheckBox()
        Me.txtInterCharacterDelay = New System.Windows.Forms.TextBox()
        Me.txtInterScanDelay = New System.Windows.Forms.TextBox()
        Me.chkEnableAdvantexOutput = New System.Windows.Forms.CheckBox()
        Me.txtAdvantexListenPort = New System.Windows.Forms.TextBox()
        Me.txtAdvantexOutputRate = New System.Windows.Forms.TextBox()
        Me.cmbAdvantexDataFormat = New System.Windows.Forms.ComboBox()
        Me.chkFileOutputEnable = New System.Windows.Forms.CheckBox()
        Me.txtFileOutputFileName = New System.Windows.Forms.TextBox()
        Me.tabScanners = New System.Windows.Forms.TabPage()
        Me.tlpScanners = New System.Windows.Forms.TableLayoutPanel()
        Me.lstScanDevices = New System.Windows.Forms.ListBox()
        Me.butAddDevice = New System.Windows.Forms.Button()
        Me.butConfigureDevice = New System.Windows.Forms.Button()
        Me.butRemoveDevice = New System.Windows.Forms.Button()
        Me.tabHotkey = New System.Windows.Forms.TabPage()
        Me.tlpHotkey = New System.Windows.Forms.TableLayoutPanel()
        Me.chkHotKeyCtrl = New System.Windows.Forms.CheckBox()
        Me.chkHotKeyAlt = New System.Windows.Forms.CheckBox()
        Me.chkHotKeyShift = New System.Windows.Forms.CheckBox()
        Me.chkHotKeyWin = New System.Windows.Forms.CheckBox()
        Me.cmbHotKeyKey = New System.Windows.Forms.ComboBox()
        Me.chkSettingsPassword = New System.Windows.Forms.CheckBox()
        Me.txtSettingsPassword = New System.Windows.Forms.TextBox()
        Me.butOk = New System.Windows.Forms.Button()
        Me.butCancel = New System.Windows.Forms.Button()
        Me.butApply = New System.Windows.Forms.Button()
        Me.lblReaderType = New System.Windows.Forms.Label()
        Me.lblReaderHost = New System.Windows.Forms.Label()
        Me.lblReaderPort = New System.Windows.Forms.Label()
        Me.lblReaderUsername = New System.Windows.Forms.Label()
        Me.lblReaderPassword = New System.Windows.Forms.Label()
        Me.lblAntennaPower = New System.Windows.Forms.Label()
        Me.lblTagLifetime = New System.Windows.Forms.Label()
        Me.lblCaptionStatus = New System.Windows.Forms.Label()
        Me.lblTagOutputFormat = New System.Windows.Forms.Label()
        Me.lblTagPrefix = New System.Windows.Forms.Label()
        Me.lblTagSuffix = New System.Windows.Forms.Label()
        Me.lblInterCharacterDelay = New System.Windows.Forms.Label()
        Me.lblInterScanDelay = New System.Windows.Forms.Label()
        Me.lblAdvantexListenPort = New System.Windows.Forms.Label()
        Me.lblAdvantexOutputRate = New System.Windows.Forms.Label()
        Me.lblAdvantexDataFormat = New System.Windows.Forms.Label()
        Me.lblFileOutputFileName = New System.Windows.Forms.Label()
        Me.lblScanDevices = New System.Windows.Forms.Label()
        Me.lblHotKeyKey = New System.Windows.Forms.Label()
        Me.lblSettingsPassword = New System.Windows.Forms.Label()
        Me.tcSettings.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpReader
        '
        Me.tlpReader.ColumnCount = 2
        Me.tlpReader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpReader.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpReader.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpReader.Name = "tlpReader"
        Me.tlpReader.Padding = New System.Windows.Forms.Padding(6)
        '
        'cmbReaderType
        '
        Me.cmbReaderType.Name = "cmbReaderType"
        Me.cmbReaderType.TabIndex = 0
        Me.cmbReaderType.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbReaderType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblReaderType.AutoSize = True
        Me.lblReaderType.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblReaderType.Name = "lblReaderType"
        Me.lblReaderType.Text = "Reader type:"
        Me.tlpReader.Controls.Add(Me.lblReaderType, 0, 0)
        Me.tlpReader.Controls.Add(Me.cmbReaderType, 1, 0)
        '
        'txtReaderHost
        '
        Me.txtReaderHost.Name = "txtReaderHost"
        Me.txtReaderHost.TabIndex = 1
        Me.txtReaderHost.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblReaderHost.AutoSize = True
        Me.lblReaderHost.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblReaderHost.Name = "lblReaderHost"
        Me.lblReaderHost.Text = "Host or serial port:"
        Me.tlpReader.Controls.Add(Me.lblReaderHost, 0, 1)
        Me.tlpReader.Controls.Add(Me.txtReaderHost, 1, 1)
        '
        'butDiscover
        '
        Me.butDiscover.Name = "butDiscover"
        Me.butDiscover.TabIndex = 2
        Me.butDiscover.Text = "Discover..."
        Me.butDiscover.AutoSize = True
        Me.tlpReader.Controls.Add(Me.butDiscover, 1, 2)
        '
        'txtReaderPort
        '
        Me.txtReaderPort.Name = "txtReaderPort"
        Me.txtReaderPort.TabIndex = 3
        Me.txtReaderPort.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblReaderPort.AutoSize = True
        Me.lblReaderPort.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblReaderPort.Name = "lblReaderPort"
        Me.lblReaderPort.Text = "Port:"
        Me.tlpReader.Controls.Add(Me.lblReaderPort, 0, 3)
        Me.tlpReader.Controls.Add(Me.txtReaderPort, 1, 3)
        '
        'txtReaderUsername
        '
        Me.txtReaderUsername.Name = "txtReaderUsername"
        Me.txtReaderUsername.TabIndex = 4
        Me.txtReaderUsername.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblReaderUsername.AutoSize = True
        Me.lblReaderUsername.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblReaderUsername.Name = "lblReaderUsername"
        Me.lblReaderUsername.Text = "User name:"
        Me.tlpReader.Controls.Add(Me.lblReaderUsername, 0, 4)
        Me.tlpReader.Controls.Add(Me.txtReaderUsername, 1, 4)
        '
        'txtReaderPassword
        '
        Me.txtReaderPassword.Name = "txtReaderPassword"
        Me.txtReaderPassword.TabIndex = 5
        Me.txtReaderPassword.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtReaderPassword.UseSystemPasswordChar = True
        Me.lblReaderPassword.AutoSize = True
        Me.lblReaderPassword.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblReaderPassword.Name = "lblReaderPassword"
        Me.lblReaderPassword.Text = "Password:"
        Me.tlpReader.Controls.Add(Me.lblReaderPassword, 0, 5)
        Me.tlpReader.Controls.Add(Me.txtReaderPassword, 1, 5)
        '
        'nudAntennaPower
        '
        Me.nudAntennaPower.Name = "nudAntennaPower"
        Me.nudAntennaPower.TabIndex = 6
        Me.nudAntennaPower.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.nudAntennaPower.Maximum = New Decimal(New Integer() {100, 0, 0, 0})
        Me.lblAntennaPower.AutoSize = True
        Me.lblAntennaPower.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblAntennaPower.Name = "lblAntennaPower"
        Me.lblAntennaPower.Text = "Antenna power (%):"
        Me.tlpReader.Controls.Add(Me.lblAntennaPower, 0, 6)
        Me.tlpReader.Controls.Add(Me.nudAntennaPower, 1, 6)
        '
        'chkAntenna0
        '
        Me.chkAntenna0.Name = "chkAntenna0"
        Me.chkAntenna0.TabIndex = 7
        Me.chkAntenna0.Text = "Antenna 0"
        Me.chkAntenna0.AutoSize = True
        Me.tlpReader.Controls.Add(Me.chkAntenna0, 1, 7)
        '
        'chkAntenna1
        '
        Me.chkAntenna1.Name = "chkAntenna1"
        Me.chkAntenna1.TabIndex = 8
        Me.chkAntenna1.Text = "Antenna 1"
        Me.chkAntenna1.AutoSize = True
        Me.tlpReader.Controls.Add(Me.chkAntenna1, 1, 8)
        '
        'chkAntenna2
        '
        Me.chkAntenna2.Name = "chkAntenna2"
        Me.chkAntenna2.TabIndex = 9
        Me.chkAntenna2.Text = "Antenna 2"
        Me.chkAntenna2.AutoSize = True
        Me.tlpReader.Controls.Add(Me.chkAntenna2, 1, 9)
        '
        'chkAntenna3
        '
        Me.chkAntenna3.Name = "chkAntenna3"
        Me.chkAntenna3.TabIndex = 10
        Me.chkAntenna3.Text = "Antenna 3"
        Me.chkAntenna3.AutoSize = True
        Me.tlpReader.Controls.Add(Me.chkAntenna3, 1, 10)
        '
        'txtTagLifetime
        '
        Me.txtTagLifetime.Name = "txtTagLifetime"
        Me.txtTagLifetime.TabIndex = 11
        Me.txtTagLifetime.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTagLifetime.AutoSize = True
        Me.lblTagLifetime.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTagLifetime.Name = "lblTagLifetime"
        Me.lblTagLifetime.Text = "Tag lifetime (ms):"
        Me.tlpReader.Controls.Add(Me.lblTagLifetime, 0, 11)
        Me.tlpReader.Controls.Add(Me.txtTagLifetime, 1, 11)
        '
        'chkEnableScanner
        '
        Me.chkEnableScanner.Name = "chkEnableScanner"
        Me.chkEnableScanner.TabIndex = 12
        Me.chkEnableScanner.Text = "Scanner enabled"
        Me.chkEnableScanner.AutoSize = True
        Me.tlpReader.Controls.Add(Me.chkEnableScanner, 1, 12)
        '
        'chkEnableBeep
        '
        Me.chkEnableBeep.Name = "chkEnableBeep"
        Me.chkEnableBeep.TabIndex = 13
        Me.chkEnableBeep.Text = "Beep on scan"
        Me.chkEnableBeep.AutoSize = True
        Me.tlpReader.Controls.Add(Me.chkEnableBeep, 1, 13)
        '
        'lblStatus
        '
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.TabIndex = 14
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCaptionStatus.AutoSize = True
        Me.lblCaptionStatus.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblCaptionStatus.Name = "lblCaptionStatus"
        Me.lblCaptionStatus.Text = "Reader status:"
        Me.tlpReader.Controls.Add(Me.lblCaptionStatus, 0, 14)
        Me.tlpReader.Controls.Add(Me.lblStatus, 1, 14)
        '
        'tabReader
        '
        Me.tabReader.Controls.Add(Me.tlpReader)
        Me.tabReader.Name = "tabReader"
        Me.tabReader.Text = "Reader"
        Me.tabReader.UseVisualStyleBackColor = True
        Me.tcSettings.TabPages.Add(Me.tabReader)
        '
        'tlpOutput
        '
        Me.tlpOutput.ColumnCount = 2
        Me.tlpOutput.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpOutput.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpOutput.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpOutput.Name = "tlpOutput"
        Me.tlpOutput.Padding = New System.Windows.Forms.Padding(6)
        '
        'cmbTagOutputFormat
        '
        Me.cmbTagOutputFormat.Name = "cmbTagOutputFormat"
        Me.cmbTagOutputFormat.TabIndex = 15
        Me.cmbTagOutputFormat.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbTagOutputFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblTagOutputFormat.AutoSize = True
        Me.lblTagOutputFormat.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTagOutputFormat.Name = "lblTagOutputFormat"
        Me.lblTagOutputFormat.Text = "Tag format:"
        Me.tlpOutput.Controls.Add(Me.lblTagOutputFormat, 0, 0)
        Me.tlpOutput.Controls.Add(Me.cmbTagOutputFormat, 1, 0)
        '
        'txtTagPrefix
        '
        Me.txtTagPrefix.Name = "txtTagPrefix"
        Me.txtTagPrefix.TabIndex = 16
        Me.txtTagPrefix.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTagPrefix.AutoSize = True
        Me.lblTagPrefix.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTagPrefix.Name = "lblTagPrefix"
        Me.lblTagPrefix.Text = "Prefix ({CR}, {TAB}):"
        Me.tlpOutput.Controls.Add(Me.lblTagPrefix, 0, 1)
        Me.tlpOutput.Controls.Add(Me.txtTagPrefix, 1, 1)
        '
        'txtTagSuffix
        '
        Me.txtTagSuffix.Name = "txtTagSuffix"
        Me.txtTagSuffix.TabIndex = 17
        Me.txtTagSuffix.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTagSuffix.AutoSize = True
        Me.lblTagSuffix.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblTagSuffix.Name = "lblTagSuffix"
        Me.lblTagSuffix.Text = "Suffix ({CR}, {TAB}):"
        Me.tlpOutput.Controls.Add(Me.lblTagSuffix, 0, 2)
        Me.tlpOutput.Controls.Add(Me.txtTagSuffix, 1, 2)
        '
        'chkEnableKeyboardOutput
        '
        Me.chkEnableKeyboardOutput.Name = "chkEnableKeyboardOutput"
        Me.chkEnableKeyboardOutput.TabIndex = 18
        Me.chkEnableKeyboardOutput.Text = "Keyboard output"
        Me.chkEnableKeyboardOutput.AutoSize = True
        Me.tlpOutput.Controls.Add(Me.chkEnableKeyboardOutput, 1, 3)
        '
        'txtInterCharacterDelay
        '
        Me.txtInterCharacterDelay.Name = "txtInterCharacterDelay"
        Me.txtInterCharacterDelay.TabIndex = 19
        Me.txtInterCharacterDelay.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInterCharacterDelay.AutoSize = True
        Me.lblInterCharacterDelay.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblInterCharacterDelay.Name = "lblInterCharacterDelay"
        Me.lblInterCharacterDelay.Text = "Inter-character delay (ms):"
        Me.tlpOutput.Controls.Add(Me.lblInterCharacterDelay, 0, 4)
        Me.tlpOutput.Controls.Add(Me.txtInterCharacterDelay, 1, 4)
        '
        'txtInterScanDelay
        '
        Me.txtInterScanDelay.Name = "txtInterScanDelay"
        Me.txtInterScanDelay.TabIndex = 20
        Me.txtInterScanDelay.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInterScanDelay.AutoSize = True
        Me.lblInterScanDelay.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblInterScanDelay.Name = "lblInterScanDelay"
        Me.lblInterScanDelay.Text = "Inter-scan delay (ms):"
        Me.tlpOutput.Controls.Add(Me.lblInterScanDelay, 0, 5)
        Me.tlpOutput.Controls.Add(Me.txtInterScanDelay, 1, 5)
        '
        'chkEnableAdvantexOutput
        '
        Me.chkEnableAdvantexOutput.Name = "chkEnableAdvantexOutput"
        Me.chkEnableAdvantexOutput.TabIndex = 21
        Me.chkEnableAdvantexOutput.Text = "Advantex output"
        Me.chkEnableAdvantexOutput.AutoSize = True
        Me.tlpOutput.Controls.Add(Me.chkEnableAdvantexOutput, 1, 6)
        '
        'txtAdvantexListenPort
        '
        Me.txtAdvantexListenPort.Name = "txtAdvantexListenPort"
        Me.txtAdvantexListenPort.TabIndex = 22
        Me.txtAdvantexListenPort.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAdvantexListenPort.AutoSize = True
        Me.lblAdvantexListenPort.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblAdvantexListenPort.Name = "lblAdvantexListenPort"
        Me.lblAdvantexListenPort.Text = "Advantex listen port:"
        Me.tlpOutput.Controls.Add(Me.lblAdvantexListenPort, 0, 7)
        Me.tlpOutput.Controls.Add(Me.txtAdvantexListenPort, 1, 7)
        '
        'txtAdvantexOutputRate
        '
        Me.txtAdvantexOutputRate.Name = "txtAdvantexOutputRate"
        Me.txtAdvantexOutputRate.TabIndex = 23
        Me.txtAdvantexOutputRate.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAdvantexOutputRate.AutoSize = True
        Me.lblAdvantexOutputRate.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblAdvantexOutputRate.Name = "lblAdvantexOutputRate"
        Me.lblAdvantexOutputRate.Text = "Advantex output rate (ms):"
        Me.tlpOutput.Controls.Add(Me.lblAdvantexOutputRate, 0, 8)
        Me.tlpOutput.Controls.Add(Me.txtAdvantexOutputRate, 1, 8)
        '
        'cmbAdvantexDataFormat
        '
        Me.cmbAdvantexDataFormat.Name = "cmbAdvantexDataFormat"
        Me.cmbAdvantexDataFormat.TabIndex = 24
        Me.cmbAdvantexDataFormat.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbAdvantexDataFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblAdvantexDataFormat.AutoSize = True
        Me.lblAdvantexDataFormat.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblAdvantexDataFormat.Name = "lblAdvantexDataFormat"
        Me.lblAdvantexDataFormat.Text = "Advantex data format:"
        Me.tlpOutput.Controls.Add(Me.lblAdvantexDataFormat, 0, 9)
        Me.tlpOutput.Controls.Add(Me.cmbAdvantexDataFormat, 1, 9)
        '
        'chkFileOutputEnable
        '
        Me.chkFileOutputEnable.Name = "chkFileOutputEnable"
        Me.chkFileOutputEnable.TabIndex = 25
        Me.chkFileOutputEnable.Text = "File output"
        Me.chkFileOutputEnable.AutoSize = True
        Me.tlpOutput.Controls.Add(Me.chkFileOutputEnable, 1, 10)
        '
        'txtFileOutputFileName
        '
        Me.txtFileOutputFileName.Name = "txtFileOutputFileName"
        Me.txtFileOutputFileName.TabIndex = 26
        Me.txtFileOutputFileName.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFileOutputFileName.AutoSize = True
        Me.lblFileOutputFileName.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblFileOutputFileName.Name = "lblFileOutputFileName"
        Me.lblFileOutputFileName.Text = "Output file:"
        Me.tlpOutput.Controls.Add(Me.lblFileOutputFileName, 0, 11)
        Me.tlpOutput.Controls.Add(Me.txtFileOutputFileName, 1, 11)
        '
        'tabOutput
        '
        Me.tabOutput.Controls.Add(Me.tlpOutput)
        Me.tabOutput.Name = "tabOutput"
        Me.tabOutput.Text = "Output"
        Me.tabOutput.UseVisualStyleBackColor = True
        Me.tcSettings.TabPages.Add(Me.tabOutput)
        '
        'tlpScanners
        '
        Me.tlpScanners.ColumnCount = 2
        Me.tlpScanners.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpScanners.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpScanners.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpScanners.Name = "tlpScanners"
        Me.tlpScanners.Padding = New System.Windows.Forms.Padding(6)
        '
        'lstScanDevices
        '
        Me.lstScanDevices.Name = "lstScanDevices"
        Me.lstScanDevices.TabIndex = 27
        Me.lstScanDevices.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstScanDevices.Height = 120
        Me.lblScanDevices.AutoSize = True
        Me.lblScanDevices.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblScanDevices.Name = "lblScanDevices"
        Me.lblScanDevices.Text = "Cordless scanners:"
        Me.tlpScanners.Controls.Add(Me.lblScanDevices, 0, 0)
        Me.tlpScanners.Controls.Add(Me.lstScanDevices, 1, 0)
        '
        'butAddDevice
        '
        Me.butAddDevice.Name = "butAddDevice"
        Me.butAddDevice.TabIndex = 28
        Me.butAddDevice.Text = "Add..."
        Me.butAddDevice.AutoSize = True
        Me.tlpScanners.Controls.Add(Me.butAddDevice, 1, 1)
        '
        'butConfigureDevice
        '
        Me.butConfigureDevice.Name = "butConfigureDevice"
        Me.butConfigureDevice.TabIndex = 29
        Me.butConfigureDevice.Text = "Configure..."
        Me.butConfigureDevice.AutoSize = True
        Me.tlpScanners.Controls.Add(Me.butConfigureDevice, 1, 2)
        '
        'butRemoveDevice
        '
        Me.butRemoveDevice.Name = "butRemoveDevice"
        Me.butRemoveDevice.TabIndex = 30
        Me.butRemoveDevice.Text = "Remove"
        Me.butRemoveDevice.AutoSize = True
        Me.tlpScanners.Controls.Add(Me.butRemoveDevice, 1, 3)
        '
        'tabScanners
        '
        Me.tabScanners.Controls.Add(Me.tlpScanners)
        Me.tabScanners.Name = "tabScanners"
        Me.tabScanners.Text = "Scanners"
        Me.tabScanners.UseVisualStyleBackColor = True
        Me.tcSettings.TabPages.Add(Me.tabScanners)
        '
        'tlpHotkey
        '
        Me.tlpHotkey.ColumnCount = 2
        Me.tlpHotkey.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Me.tlpHotkey.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpHotkey.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpHotkey.Name = "tlpHotkey"
        Me.tlpHotkey.Padding = New System.Windows.Forms.Padding(6)
        '
        'chkHotKeyCtrl
        '
        Me.chkHotKeyCtrl.Name = "chkHotKeyCtrl"
        Me.chkHotKeyCtrl.TabIndex = 31
        Me.chkHotKeyCtrl.Text = "Ctrl"
        Me.chkHotKeyCtrl.AutoSize = True
        Me.tlpHotkey.Controls.Add(Me.chkHotKeyCtrl, 1, 0)
        '
        'chkHotKeyAlt
        '
        Me.chkHotKeyAlt.Name = "chkHotKeyAlt"
        Me.chkHotKeyAlt.TabIndex = 32
        Me.chkHotKeyAlt.Text = "Alt"
        Me.chkHotKeyAlt.AutoSize = True
        Me.tlpHotkey.Controls.Add(Me.chkHotKeyAlt, 1, 1)
        '
        'chkHotKeyShift
        '
        Me.chkHotKeyShift.Name = "chkHotKeyShift"
        Me.chkHotKeyShift.TabIndex = 33
        Me.chkHotKeyShift.Text = "Shift"
        Me.chkHotKeyShift.AutoSize = True
        Me.tlpHotkey.Controls.Add(Me.chkHotKeyShift, 1, 2)
        '
        'chkHotKeyWin
        '
        Me.chkHotKeyWin.Name = "chkHotKeyWin"
        Me.chkHotKeyWin.TabIndex = 34
        Me.chkHotKeyWin.Text = "Win"
        Me.chkHotKeyWin.AutoSize = True
        Me.tlpHotkey.Controls.Add(Me.chkHotKeyWin, 1, 3)
        '
        'cmbHotKeyKey
        '
        Me.cmbHotKeyKey.Name = "cmbHotKeyKey"
        Me.cmbHotKeyKey.TabIndex = 35
        Me.cmbHotKeyKey.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbHotKeyKey.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lblHotKeyKey.AutoSize = True
        Me.lblHotKeyKey.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblHotKeyKey.Name = "lblHotKeyKey"
        Me.lblHotKeyKey.Text = "Pause hotkey key:"
        Me.tlpHotkey.Controls.Add(Me.lblHotKeyKey, 0, 4)
        Me.tlpHotkey.Controls.Add(Me.cmbHotKeyKey, 1, 4)
        '
        'chkSettingsPassword
        '
        Me.chkSettingsPassword.Name = "chkSettingsPassword"
        Me.chkSettingsPassword.TabIndex = 36
        Me.chkSettingsPassword.Text = "Settings password required"
        Me.chkSettingsPassword.AutoSize = True
        Me.tlpHotkey.Controls.Add(Me.chkSettingsPassword, 1, 5)
        '
        'txtSettingsPassword
        '
        Me.txtSettingsPassword.Name = "txtSettingsPassword"
        Me.txtSettingsPassword.TabIndex = 37
        Me.txtSettingsPassword.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSettingsPassword.UseSystemPasswordChar = True
        Me.lblSettingsPassword.AutoSize = True
        Me.lblSettingsPassword.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblSettingsPassword.Name = "lblSettingsPassword"
        Me.lblSettingsPassword.Text = "New password:"
        Me.tlpHotkey.Controls.Add(Me.lblSettingsPassword, 0, 6)
        Me.tlpHotkey.Controls.Add(Me.txtSettingsPassword, 1, 6)
        '
        'tabHotkey
        '
        Me.tabHotkey.Controls.Add(Me.tlpHotkey)
        Me.tabHotkey.Name = "tabHotkey"
        Me.tabHotkey.Text = "Hotkey && Password"
        Me.tabHotkey.UseVisualStyleBackColor = True
        Me.tcSettings.TabPages.Add(Me.tabHotkey)
        '
        'tcSettings
        '
        Me.tcSettings.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcSettings.Location = New System.Drawing.Point(12, 12)
        Me.tcSettings.Name = "tcSettings"
        Me.tcSettings.SelectedIndex = 0
        Me.tcSettings.Size = New System.Drawing.Size(440, 470)
        '
        'butOk
        '
        Me.butOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butOk.Location = New System.Drawing.Point(215, 490)
        Me.butOk.Name = "butOk"
        Me.butOk.Size = New System.Drawing.Size(75, 23)
        Me.butOk.Text = "OK"
        '
        'butCancel
        '
        Me.butCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butCancel.Location = New System.Drawing.Point(296, 490)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(75, 23)
        Me.butCancel.Text = "Cancel"
        '
        'butApply
        '
        Me.butApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butApply.Location = New System.Drawing.Point(377, 490)
        Me.butApply.Name = "butApply"
        Me.butApply.Size = New System.Drawing.Size(75, 23)
        Me.butApply.Text = "Apply"
        '
        'frmSettings
        '
        Me.AcceptButton = Me.butOk
        Me.CancelButton = Me.butCancel
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(464, 525)
        Me.Controls.Add(Me.tcSettings)
        Me.Controls.Add(Me.butOk)
        Me.Controls.Add(Me.butCancel)
        Me.Controls.Add(Me.butApply)
        Me.Name = "frmSettings"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        Me.tcSettings.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents tcSettings As System.Windows.Forms.TabControl
    Friend WithEvents tabReader As System.Windows.Forms.TabPage
    Friend WithEvents tlpReader As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmbReaderType As System.Windows.Forms.ComboBox
    Friend WithEvents txtReaderHost As System.Windows.Forms.TextBox
    Friend WithEvents butDiscover As System.Windows.Forms.Button
    Friend WithEvents txtReaderPort As System.Windows.Forms.TextBox
    Friend WithEvents txtReaderUsername As System.Windows.Forms.TextBox
    Friend WithEvents txtReaderPassword As System.Windows.Forms.TextBox
    Friend WithEvents nudAntennaPower As System.Windows.Forms.NumericUpDown
    Friend WithEvents chkAntenna0 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAntenna1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAntenna2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkAntenna3 As System.Windows.Forms.CheckBox
    Friend WithEvents txtTagLifetime As System.Windows.Forms.TextBox
    Friend WithEvents chkEnableScanner As System.Windows.Forms.CheckBox
    Friend WithEvents chkEnableBeep As System.Windows.Forms.CheckBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents tabOutput As System.Windows.Forms.TabPage
    Friend WithEvents tlpOutput As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents cmbTagOutputFormat As System.Windows.Forms.ComboBox
    Friend WithEvents txtTagPrefix As System.Windows.Forms.TextBox
    Friend WithEvents txtTagSuffix As System.Windows.Forms.TextBox
    Friend WithEvents chkEnableKeyboardOutput As System.Windows.Forms.CheckBox
    Friend WithEvents txtInterCharacterDelay As System.Windows.Forms.TextBox
    Friend WithEvents txtInterScanDelay As System.Windows.Forms.TextBox
    Friend WithEvents chkEnableAdvantexOutput As System.Windows.Forms.CheckBox
    Friend WithEvents txtAdvantexListenPort As System.Windows.Forms.TextBox
    Friend WithEvents txtAdvantexOutputRate As System.Windows.Forms.TextBox
    Friend WithEvents cmbAdvantexDataFormat As System.Windows.Forms.ComboBox
    Friend WithEvents chkFileOutputEnable As System.Windows.Forms.CheckBox
    Friend WithEvents txtFileOutputFileName As System.Windows.Forms.TextBox
    Friend WithEvents tabScanners As System.Windows.Forms.TabPage
    Friend WithEvents tlpScanners As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lstScanDevices As System.Windows.Forms.ListBox
    Friend WithEvents butAddDevice As System.Windows.Forms.Button
    Friend WithEvents butConfigureDevice As System.Windows.Forms.Button
    Friend WithEvents butRemoveDevice As System.Windows.Forms.Button
    Friend WithEvents tabHotkey As System.Windows.Forms.TabPage
    Friend WithEvents tlpHotkey As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkHotKeyCtrl As System.Windows.Forms.CheckBox
    Friend WithEvents chkHotKeyAlt As System.Windows.Forms.CheckBox
    Friend WithEvents chkHotKeyShift As System.Windows.Forms.CheckBox
    Friend WithEvents chkHotKeyWin As System.Windows.Forms.CheckBox
    Friend WithEvents cmbHotKeyKey As System.Windows.Forms.ComboBox
    Friend WithEvents chkSettingsPassword As System.Windows.Forms.CheckBox
    Friend WithEvents txtSettingsPassword As System.Windows.Forms.TextBox
    Friend WithEvents butOk As System.Windows.Forms.Button
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents butApply As System.Windows.Forms.Button
    Friend WithEvents lblReaderType As System.Windows.Forms.Label
    Friend WithEvents lblReaderHost As System.Windows.Forms.Label
    Friend WithEvents lblReaderPort As System.Windows.Forms.Label
    Friend WithEvents lblReaderUsername As System.Windows.Forms.Label
    Friend WithEvents lblReaderPassword As System.Windows.Forms.Label
    Friend WithEvents lblAntennaPower As System.Windows.Forms.Label
    Friend WithEvents lblTagLifetime As System.Windows.Forms.Label
    Friend WithEvents lblCaptionStatus As System.Windows.Forms.Label
    Friend WithEvents lblTagOutputFormat As System.Windows.Forms.Label
    Friend WithEvents lblTagPrefix As System.Windows.Forms.Label
    Friend WithEvents lblTagSuffix As System.Windows.Forms.Label
    Friend WithEvents lblInterCharacterDelay As System.Windows.Forms.Label
    Friend WithEvents lblInterScanDelay As System.Windows.Forms.Label
    Friend WithEvents lblAdvantexListenPort As System.Windows.Forms.Label
    Friend WithEvents lblAdvantexOutputRate As System.Windows.Forms.Label
    Friend WithEvents lblAdvantexDataFormat As System.Windows.Forms.Label
    Friend WithEvents lblFileOutputFileName As System.Windows.Forms.Label
    Friend WithEvents lblScanDevices As System.Windows.Forms.Label
    Friend WithEvents lblHotKeyKey As System.Windows.Forms.Label
    Friend WithEvents lblSettingsPassword As System.Windows.Forms.Label
End Class
