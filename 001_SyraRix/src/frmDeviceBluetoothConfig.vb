' A dialog for editing a Bluetooth scan device's name, MAC address and transmit power. On load it
' fills the controls from the config assigned through ScanDeviceConfig, so that config must be set
' before the form loads for its values to appear. The Scan button runs Bluetooth discovery into a
' bound list, and picking an entry copies its address into the MAC box. OK validates the MAC,
' writes the controls back into the config (creating one if none was set) and closes with
' DialogResult.OK, while Cancel closes without saving.
Imports System.ComponentModel
Imports InTheHand.Net
Imports InTheHand.Net.Sockets
Imports System.Text.RegularExpressions

Public Class frmDeviceBluetoothConfig
    Inherits frmDeviceConfigFormBase

    Private m_sdcbConfig As ScanDeviceConfigBluetooth

    Public Overrides Property ScanDeviceConfig() As ScanDeviceConfig
        Set(value As ScanDeviceConfig)
            ' TryCast yields Nothing for any other config type, so PopulateForm then leaves the
            ' controls blank and SaveForm builds a new Bluetooth config.
            Me.m_sdcbConfig = TryCast(value, ScanDeviceConfigBluetooth)
        End Set
        Get
            Return m_sdcbConfig
        End Get
    End Property

    Private m_blDevices As New BindingList(Of DeviceEntry)

    Private Class DeviceEntry
        Public ReadOnly Property DisplayName() As String
            Get
                Return String.Format("{0} ({1})", Me.DeviceInfo.DeviceName, Me.DeviceInfo.DeviceAddress)
            End Get
        End Property

        Public ReadOnly Property DeviceInfo() As BluetoothDeviceInfo

        Public Sub New(bdiDeviceInfo As BluetoothDeviceInfo)
            Me._DeviceInfo = bdiDeviceInfo
        End Sub
    End Class


    Private Sub frmDeviceBluetoothConfig_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Me.PopulateForm()

        Me.lstDevices.DisplayMember = "DisplayName"
        ' Binding to the BindingList makes the list box follow each Clear and Add done by the
        ' scan.
        Me.lstDevices.DataSource = Me.m_blDevices
    End Sub

    Private Sub lstDevices_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles lstDevices.SelectedIndexChanged
        ' SelectedItem can be Nothing while the list is empty or being cleared.
        If (Me.lstDevices.SelectedItem IsNot Nothing) Then Me.txtBluetoothMac.Text = CType(Me.lstDevices.SelectedItem, DeviceEntry).DeviceInfo.DeviceAddress.ToString()
    End Sub

    Private Sub butScan_Click(sender As System.Object, e As System.EventArgs) Handles butScan.Click
        Me.m_blDevices.Clear()

        Using ccDiscover As New BluetoothClient()
            ' DiscoverDevices runs synchronously, so the form does not respond until discovery
            ' ends.
            For Each bdiDevice As BluetoothDeviceInfo In ccDiscover.DiscoverDevices()
                Me.m_blDevices.Add(New DeviceEntry(bdiDevice))
            Next
        End Using
    End Sub

    Private Sub butOk_Click(sender As System.Object, e As System.EventArgs) Handles butOk.Click
        If Not Me.SaveForm() Then
            MessageBox.Show(Me, "Some options on this screen are invalid. Please check the options and try again.", "Serial Config", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub butCancel_Click(sender As System.Object, e As System.EventArgs) Handles butCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub PopulateForm()
        If Me.m_sdcbConfig Is Nothing Then Exit Sub

        Me.txtName.Text = Me.m_sdcbConfig.Name

        Me.txtBluetoothMac.Text = Me.m_sdcbConfig.BluetoothMac
        Me.tbTXPower.Value = Me.m_sdcbConfig.TXPower
    End Sub

    Private Function SaveForm() As Boolean
        ' Validating first means an invalid MAC leaves the existing config untouched.
        If Not Me.ValidateMac(Me.txtBluetoothMac.Text) Then Return False

        If Me.m_sdcbConfig Is Nothing Then Me.m_sdcbConfig = New ScanDeviceConfigBluetooth
        Me.m_sdcbConfig.Name = Me.txtName.Text

        Me.m_sdcbConfig.BluetoothMac = Me.txtBluetoothMac.Text
        Me.m_sdcbConfig.TXPower = Me.tbTXPower.Value

        Return True
    End Function

    Private Function ValidateMac(ByVal strMac As String) As Boolean
        ' Six hex pairs with optional colons, so "00:11:22:33:44:55" and "001122334455" both
        ' match; the text is stored as typed.
        Return Regex.IsMatch(strMac, "^[0-9a-fA-F]{2}:?[0-9a-fA-F]{2}:?[0-9a-fA-F]{2}:?[0-9a-fA-F]{2}:?[0-9a-fA-F]{2}:?[0-9a-fA-F]{2}$")
    End Function
End Class
