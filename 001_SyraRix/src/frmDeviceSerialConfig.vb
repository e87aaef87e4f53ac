' Dialog for editing the serial-port settings of a scan device configuration. On load it fills the
' port and option lists, selects default values, then overwrites them with any configuration
' already assigned through ScanDeviceConfig, so callers must set that property before the form
' loads. OK parses the controls back into that configuration, creating one if none was given, and
' closes with DialogResult.OK only when parsing succeeds.
Imports System.IO.Ports

Public Class frmDeviceSerialConfig
    Inherits frmDeviceConfigFormBase

    Private m_sdcsConfig As ScanDeviceConfigSerial

    Public Overrides Property ScanDeviceConfig() As ScanDeviceConfig
        Get
            Return m_sdcsConfig
        End Get
        Set(ByVal value As ScanDeviceConfig)
            ' TryCast yields Nothing for any configuration that is not a ScanDeviceConfigSerial,
            ' so the form then starts from defaults and SaveForm builds a new serial
            ' configuration.
            m_sdcsConfig = TryCast(value, ScanDeviceConfigSerial)
        End Set
    End Property

    Private Sub frmDeviceSerialConfig_Load(sender As Object, e As EventArgs) _
        Handles MyBase.Load

        Me.PopulateComPorts()
        Me.PopulateLookups()
        ' Defaults must follow PopulateLookups, because SelectedItem only matches items already in
        ' the lists. They must also precede PopulateForm, so that a supplied configuration
        ' overrides them.
        Me.LoadDefaults()
        Me.PopulateForm()
    End Sub

    Private Sub butOk_Click(sender As Object, e As EventArgs) _
        Handles butOk.Click

        ' On failure the dialog stays open with its values intact so the user can correct them.
        If Not Me.SaveForm() Then
            MessageBox.Show(Me, _
                               "Some options on this screen are invalid. Please check the options and try again.", _
                               "Serial Config", _
                               MessageBoxButtons.OK, _
                               MessageBoxIcon.Error)
            Return
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub butCancel_Click(sender As Object, e As EventArgs) _
        Handles butCancel.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub PopulateComPorts()
        Dim strName As String

        Me.cmbPort.Items.Clear()
        ' Only ports present on this machine at load time are listed, but PopulateForm sets the
        ' combo's text, so a saved port that is absent still appears.
        For Each strName In SerialPort.GetPortNames
            Me.cmbPort.Items.Add(strName)
        Next
    End Sub

    Private Sub PopulateLookups()
        Me.cmbBaudRate.Items.Clear()
        ' Items are boxed Integers, so selections must use Integer values such as 115200 in
        ' LoadDefaults for the match to succeed.
        Me.cmbBaudRate.Items.AddRange(New Object() {1200, 2400, 4800, 9600, 14400, 19200, 38400, 57600, 115200})
        Me.cmbDataBits.Items.Clear()
        Me.cmbDataBits.Items.AddRange(New Object() {7, 8})
        Me.cmbParity.Items.Clear()
        Me.cmbParity.Items.AddRange(New Object() {IO.Ports.Parity.None, _
                                                  IO.Ports.Parity.Mark, _
                                                  IO.Ports.Parity.Space, _
                                                  IO.Ports.Parity.Odd, _
                                                  IO.Ports.Parity.Even})
        Me.cmbStopBits.Items.Clear()
        Me.cmbStopBits.Items.AddRange(New Object() {IO.Ports.StopBits.One, _
                                                    IO.Ports.StopBits.OnePointFive, _
                                                    IO.Ports.StopBits.Two})
    End Sub

    Private Sub LoadDefaults()
        Me.cmbBaudRate.SelectedItem = 115200
        Me.cmbDataBits.SelectedItem = 8
        Me.cmbParity.SelectedItem = IO.Ports.Parity.None
        Me.cmbStopBits.SelectedItem = IO.Ports.StopBits.One
    End Sub

    Private Sub PopulateForm()
        ' With no configuration, the values chosen by LoadDefaults remain on screen.
        If Not Me.m_sdcsConfig Is Nothing Then
            Me.txtName.Text = Me.m_sdcsConfig.Name
            Me.cmbPort.Text = Me.m_sdcsConfig.ComPort
            Me.cmbBaudRate.Text = Me.m_sdcsConfig.BaudRate
            Me.cmbDataBits.Text = Me.m_sdcsConfig.DataBits
            ' Enum names are shown as text so SaveForm can read them back with Enum.TryParse, e.g.
            ' "Even" round-trips to Parity.Even.
            Me.cmbParity.Text = Me.m_sdcsConfig.Parity.ToString()
            Me.cmbStopBits.Text = Me.m_sdcsConfig.StopBits.ToString()
            Me.chkRtsCts.Checked = Me.m_sdcsConfig.RtsCts
            Me.chkDsrDtr.Checked = Me.m_sdcsConfig.DsrDtr
            Me.chkXOnXOff.Checked = Me.m_sdcsConfig.XOnXOff
            Me.tbTXPower.Value = Me.m_sdcsConfig.TXPower
        End If
    End Sub

    Private Function SaveForm() As Boolean
        Dim intBaudRate As Integer
        Dim eParity As IO.Ports.Parity
        Dim eStopBits As IO.Ports.StopBits

        ' AndAlso stops at the first failed parse, and nothing is written unless all three
        ' succeed, so an invalid entry leaves the existing configuration unchanged.
        If Integer.TryParse(Me.cmbBaudRate.Text, intBaudRate) _
            AndAlso [Enum].TryParse(Me.cmbParity.Text, eParity) _
            AndAlso [Enum].TryParse(Me.cmbStopBits.Text, eStopBits) Then

            ' After a successful save, ScanDeviceConfig returns a serial configuration even if the
            ' caller supplied none.
            If Me.m_sdcsConfig Is Nothing Then Me.m_sdcsConfig = New ScanDeviceConfigSerial

            Me.m_sdcsConfig.Name = Me.txtName.Text
            Me.m_sdcsConfig.ComPort = Me.cmbPort.Text
            Me.m_sdcsConfig.BaudRate = intBaudRate
            Me.m_sdcsConfig.DataBits = CInt(Me.cmbDataBits.Text)
            Me.m_sdcsConfig.Parity = eParity
            Me.m_sdcsConfig.StopBits = eStopBits
            Me.m_sdcsConfig.RtsCts = Me.chkRtsCts.Checked
            Me.m_sdcsConfig.DsrDtr = Me.chkDsrDtr.Checked
            Me.m_sdcsConfig.XOnXOff = Me.chkXOnXOff.Checked
            Me.m_sdcsConfig.TXPower = Me.tbTXPower.Value

            Return True
        End If

        Return False
    End Function
End Class
