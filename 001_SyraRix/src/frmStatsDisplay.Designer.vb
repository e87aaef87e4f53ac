<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStatsDisplay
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTagsVisible = New System.Windows.Forms.Label()
        Me.lblTagsEmitted = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblTagsVisible
        '
        Me.lblTagsVisible.AutoSize = True
        Me.lblTagsVisible.Location = New System.Drawing.Point(12, 9)
        Me.lblTagsVisible.Name = "lblTagsVisible"
        Me.lblTagsVisible.Text = "Tags visible: 0"
        '
        'lblTagsEmitted
        '
        Me.lblTagsEmitted.AutoSize = True
        Me.lblTagsEmitted.Location = New System.Drawing.Point(12, 31)
        Me.lblTagsEmitted.Name = "lblTagsEmitted"
        Me.lblTagsEmitted.Text = "Distinct tags seen: 0"
        '
        'frmStatsDisplay
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(220, 60)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblTagsVisible)
        Me.Controls.Add(Me.lblTagsEmitted)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmStatsDisplay"
        Me.ShowInTaskbar = False
        Me.Text = "Statistics"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblTagsVisible As System.Windows.Forms.Label
    Friend WithEvents lblTagsEmitted As System.Windows.Forms.Label
End Class
