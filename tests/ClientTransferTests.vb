Public Class ClientTransferTests
    Inherits ToolTest

    ' C2: Send Review Data copies the data to backup, pushes it and flags SendOnly.
    <Fact>
    Public Sub SendReviewDataBacksUpPushesAndFlagsSendOnly()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw", "books.tlg"})
                   client.password.Text = "alpha1"
                   Click(client, "btnTransferReview")
                   Assert.Equal({"books.qbw", "books.tlg"}, Names(BackupDir))
                   Assert.Equal({"books.qbw", "books.tlg"}, Names(Path.Combine(Storage, "sync", "1001", "review")))
                   Assert.Equal(1, Flag("SendOnly"))
                   Assert.Contains(Message9, client.statusBox.Text)
               End Sub)
    End Sub
End Class
