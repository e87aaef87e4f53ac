<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMonitor
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal blnDisposing As Boolean)
        Try
            If blnDisposing Then
                If Not (m_amMessenger Is Nothing) Then
                    m_amMessenger.Dispose()
                    m_amMessenger = Nothing
                End If
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(blnDisposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMonitor))
        Me.lvTags = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ScreenLogListener1 = New Valtatia.Logging.ScreenLogListener
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvTags
        '
        Me.lvTags.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader3})
        Me.lvTags.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvTags.HideSelection = False
        Me.lvTags.Location = New System.Drawing.Point(0, 0)
        Me.lvTags.Name = "lvTags"
        Me.lvTags.Size = New System.Drawing.Size(803, 284)
        Me.lvTags.TabIndex = 0
        Me.lvTags.UseCompatibleStateImageBehavior = False
        Me.lvTags.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "ID (hex)"
        Me.ColumnHeader1.Width = 240
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Ant #"
        '
        'ScreenLogListener1
        '
        Me.ScreenLogListener1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ScreenLogListener1.Location = New System.Drawing.Point(0, 0)
        Me.ScreenLogListener1.Name = "ScreenLogListener1"
        Me.ScreenLogListener1.Size = New System.Drawing.Size(803, 162)
        Me.ScreenLogListener1.TabIndex = 1
        Me.ScreenLogListener1.Text = "ScreenLogListener1"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.lvTags)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.ScreenLogListener1)
        Me.SplitContainer1.Size = New System.Drawing.Size(803, 450)
        Me.SplitContainer1.SplitterDistance = 284
        Me.SplitContainer1.TabIndex = 2
        '
        'frmMonitor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(803, 450)
        Me.ControlBox = False
        Me.Controls.Add(Me.SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMonitor"
        Me.ShowIcon = False
        Me.Text = "Tag Monitor"
        Me.TopMost = True
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Private WithEvents lvTags As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ScreenLogListener1 As Valtatia.Logging.ScreenLogListener
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer

End Class
