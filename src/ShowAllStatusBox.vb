' The full status history: the main forms append every message to statusBox, and this window
' shows it on a double-click of their status box.
Friend Class ShowAllStatusBox
    Inherits System.Windows.Forms.Form

    Public Sub ShowBox(text As String)
        Me.Show()
        statusBox.SelectionStart = statusBox.TextLength
        statusBox.ScrollToCaret()
    End Sub

    ' Closing only hides the window, so the history is kept for the next ShowBox.
    Private Sub ShowAllStatusBox_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub

End Class
