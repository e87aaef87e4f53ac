''' <summary>
''' A dialog that lists the descriptors returned by Device.GetDescriptors and shows the selected
''' one's Description. Select stores the chosen descriptor in Descriptor and closes with OK, while
''' Cancel closes with Cancel. If Select was never clicked, Descriptor stays Nothing.
''' </summary>
Public Class frmSelectNewDevice
    Public ReadOnly Property Descriptor() As Device.Descriptor
        Get
            Return m_dDescriptor
        End Get
    End Property
    Private m_dDescriptor As Device.Descriptor
    Private Sub frmSelectNewDevice_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PopulateDevices()
    End Sub
    Private Sub lbDeviceType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbDeviceType.SelectedIndexChanged
        ' Select stays disabled while nothing is selected, so butSelect_Click always reads a real
        ' selection.
        butSelect.Enabled = (Not (lbDeviceType.SelectedItem Is Nothing))
        lblDescription.Text = TryCast(lbDeviceType.SelectedItem, Device.Descriptor)?.Description
    End Sub
    Private Sub butSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butSelect.Click
        ' No ValueMember is set, so SelectedValue is the bound descriptor object itself.
        m_dDescriptor = CType(lbDeviceType.SelectedValue, Device.Descriptor)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub butCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles butCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub PopulateDevices()
        lbDeviceType.DisplayMember = "Name"
        lbDeviceType.DataSource = Device.GetDescriptors
    End Sub

End Class
