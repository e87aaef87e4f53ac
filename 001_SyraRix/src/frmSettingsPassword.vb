''' <summary>
''' Asks for the settings password. Closes with OK only when the MD5 of what was typed equals
''' Settings.SettingsPasswordMD5.
''' </summary>
Public Class frmSettingsPassword

    Friend Shared Function HashPassword(strPassword As String) As Byte()
        Using md5Hash As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
            Return md5Hash.ComputeHash(System.Text.Encoding.UTF8.GetBytes(strPassword))
        End Using
    End Function

    Friend Function CheckPassword() As Boolean
        Return ArraysEqual(HashPassword(Me.txtPassword.Text), Settings.SettingsPasswordMD5)
    End Function

    Private Sub butOk_Click(sender As Object, e As EventArgs) Handles butOk.Click
        If Me.CheckPassword() Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show(Me, "The password is not correct.", "Settings", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.txtPassword.SelectAll()
        End If
    End Sub

End Class
