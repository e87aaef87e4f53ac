''' <summary>
''' Shows the program's name, version and copyright, read from its assembly.
''' </summary>
Public Class frmAbout

    Private Sub frmAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim asmProgram As Reflection.Assembly = GetType(frmAbout).Assembly

        Me.lblProductName.Text = Application.ProductName
        Me.lblVersion.Text = "Version " & asmProgram.GetName().Version.ToString()
        Me.lblCopyright.Text = CType(Attribute.GetCustomAttribute(asmProgram, GetType(Reflection.AssemblyCopyrightAttribute)), Reflection.AssemblyCopyrightAttribute)?.Copyright
    End Sub

    Private Sub butOk_Click(sender As Object, e As EventArgs) Handles butOk.Click
        Me.Close()
    End Sub

End Class
