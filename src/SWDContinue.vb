' Warning before Send Working Data (mainFormClient.SWD). STOContinue reuses it for Send to Office.
Friend Class SWDContinue
    Inherits System.Windows.Forms.Form

    Private Sub btnContinue_Click(sender As Object, e As EventArgs) Handles btnContinue.Click
        Me.Hide()
        NoClick = 1
        RunTransfer()
        NoClick = 0
    End Sub

    Protected Overridable Sub RunTransfer()
        mainFormClient.ClientTO()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
