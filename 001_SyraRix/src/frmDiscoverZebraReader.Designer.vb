<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDiscoverZebraReader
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDiscoverZebraReader))
        Me.lblHeader = New System.Windows.Forms.Label
        Me.butCancel = New System.Windows.Forms.Button
        Me.timAnimation = New System.Windows.Forms.Timer(Me.components)
        Me.lvReaders = New System.Windows.Forms.ListView
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.butOk = New System.Windows.Forms.Button
        Me.laLoading = New SyraRix.LoadingAnimation()
        Me.bwDiscover = New System.ComponentModel.BackgroundWorker()
        Me.SuspendLayout()
        '
        'lblHeader
        '
        Me.lblHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblHeader.Location = New System.Drawing.Point(9, 9)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(462, 23)
        Me.lblHeader.TabIndex = 0
        Me.lblHeader.Text = "Searching for Zebra RFiD Readers..."
        '
        'butCancel
        '
        Me.butCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.butCancel.Location = New System.Drawing.Point(422, 186)
        Me.butCancel.Name = "butCancel"
        Me.butCancel.Size = New System.Drawing.Size(75, 23)
        Me.butCancel.TabIndex = 4
        Me.butCancel.Text = "&Cancel"
        Me.butCancel.UseVisualStyleBackColor = True
        '
        'timAnimation
        '
        Me.timAnimation.Enabled = True
        '
        'lvReaders
        '
        Me.lvReaders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvReaders.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3})
        Me.lvReaders.FullRowSelect = True
        Me.lvReaders.HideSelection = False
        Me.lvReaders.Location = New System.Drawing.Point(12, 38)
        Me.lvReaders.Name = "lvReaders"
        Me.lvReaders.Size = New System.Drawing.Size(485, 142)
        Me.lvReaders.TabIndex = 2
        Me.lvReaders.UseCompatibleStateImageBehavior = False
        Me.lvReaders.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Address"
        Me.ColumnHeader3.Width = 455
        '
        'butOk
        '
        Me.butOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.butOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.butOk.Enabled = False
        Me.butOk.Location = New System.Drawing.Point(341, 186)
        Me.butOk.Name = "butOk"
        Me.butOk.Size = New System.Drawing.Size(75, 23)
        Me.butOk.TabIndex = 3
        Me.butOk.Text = "&OK"
        Me.butOk.UseVisualStyleBackColor = True
        '
        'laLoading
        '
        Me.laLoading.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.laLoading.FixedAspect = True
        Me.laLoading.Location = New System.Drawing.Point(477, 12)
        Me.laLoading.Name = "laLoading"
        Me.laLoading.Size = New System.Drawing.Size(20, 20)
        Me.laLoading.TabIndex = 1
        Me.laLoading.Text = "LoadingAnimation1"
        '
        'bwDiscover
        '
        '
        'frmDiscoverZebraReader
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.butCancel
        Me.ClientSize = New System.Drawing.Size(509, 221)
        Me.ControlBox = False
        Me.Controls.Add(Me.butOk)
        Me.Controls.Add(Me.lvReaders)
        Me.Controls.Add(Me.laLoading)
        Me.Controls.Add(Me.butCancel)
        Me.Controls.Add(Me.lblHeader)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDiscoverZebraReader"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Discover Reader"
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents bwDiscover As System.ComponentModel.BackgroundWorker
    Private WithEvents lblHeader As System.Windows.Forms.Label
    Private WithEvents butCancel As System.Windows.Forms.Button
    Private WithEvents timAnimation As System.Windows.Forms.Timer
    Private WithEvents laLoading As LoadingAnimation
    Private WithEvents lvReaders As System.Windows.Forms.ListView
    Private WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Private WithEvents butOk As System.Windows.Forms.Button
End Class
