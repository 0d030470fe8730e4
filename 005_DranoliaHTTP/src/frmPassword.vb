Public Class frmPassword
    ''' <summary>
    ''' The text typed, set when OK (or Enter) closes the dialog; empty when it was closed any other way.
    ''' </summary>
    Public PasswordEntered As String = ""

    Private Sub frmPassword_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PasswordEntered = ""
        txtPassword.Text = ""
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        PasswordEntered = txtPassword.Text
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub
End Class
