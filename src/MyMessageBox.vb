' A message box that does not block: the text shows in lblMessage and OK closes the window.
Friend Class MyMessageBox
    Inherits System.Windows.Forms.Form

    Public Sub ShowBox(text As String)
        lblMessage.Text = text
        Me.Show()
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

End Class
