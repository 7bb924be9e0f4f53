' Asks the firm's login; mainFormFirm.Firm_Login uses it and saves it to up.txt.
Friend Class FirmLogin
    Inherits System.Windows.Forms.Form

    Public Sub ShowForm()
        Me.Show()
    End Sub

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        _strUsername = username.Text
        _strPassword = password.Text
        Me.Hide()
        mainFormFirm.Firm_Login()
    End Sub

End Class
