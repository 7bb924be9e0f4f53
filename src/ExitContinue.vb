' Asked when the client window is closed while a transfer runs (mainFormClient_FormClosing).
Friend Class ExitContinue
    Inherits System.Windows.Forms.Form

    Public Sub ShowBox()
        Me.Show()
    End Sub

    ' End, because Application.Exit would be cancelled again by the main form's FormClosing.
    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        End
    End Sub

    Private Sub btnContinue_Click(sender As Object, e As EventArgs) Handles btnContinue.Click
        Me.Close()
    End Sub

End Class
