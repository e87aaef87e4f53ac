<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectNewDevice
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lbDeviceType = New System.Windows.Forms.ListBox
        Me.butSelect = New System.Windows.Forms.Button
        Me.butCancel = New System.Windows.Forms.Button
        Me.lblDescription = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lbDeviceType
        '
        Me.lbDeviceType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lbDeviceType.FormattingEnabled = True
        Me.lbDeviceType.IntegralHeight = False
        Me.lbDeviceType.Location = New System.Drawing.Point(12, 12)
        Me.lbDeviceType.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lbDeviceType.Name = "lbDeviceType"
        Me.lbDeviceType.Size = New System.Drawing.Size(258, 216)
        Me.lbDeviceType.TabIndex = 0
        '
        'butSelect
        '
        Me.butSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butSelect.Enabled = False
        Me.butSelect.Location = New System.Drawing.Point(114, 285)
        Me.butSelect.Name = "butSelect"
        Me.butSelect.Size = New System.Drawing.Size(75, 23)
        Me.butSelect.TabIndex = 1
        Me.butSelect.Text = "&Select"
        Me.butSelect.UseVisualStyleBackColor = True
        '
        'butCancel
        '
        Me.butCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butCancel.Location = New System.Drawing.Point(195, 285)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(75, 23)
        Me.butCancel.TabIndex = 2
        Me.butCancel.Text = "&Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDescription.Location = New System.Drawing.Point(12, 228)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(258, 54)
        Me.lblDescription.TabIndex = 3
        '
        'frmSelectNewDevice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(282, 320)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.butCancel)
        Me.Controls.Add(Me.butSelect)
        Me.Controls.Add(Me.lbDeviceType)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSelectNewDevice"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "New Device"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbDeviceType As System.Windows.Forms.ListBox
    Friend WithEvents butSelect As System.Windows.Forms.Button
    Friend WithEvents butCancel As System.Windows.Forms.Button
    Friend WithEvents lblDescription As System.Windows.Forms.Label
End Class
