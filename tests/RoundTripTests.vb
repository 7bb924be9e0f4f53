''' <summary>
''' Runs one working-data round trip for client ID 1001 across three tool sessions that share one
''' flag store and storage folder. The client pushes its folder, the firm retrieves it and sends it
''' back, and a new client session pulls it into the original folder. Each stage checks where the
''' files land, which backup copies exist and how the flag pair swaps, so each stage relies on the
''' flags and files the one before it left.
''' </summary>
Public Class RoundTripTests
    Inherits ToolTest

    ' Working data goes from the client to the firm and back, with the files and flags at each step.
    <Fact>
    Public Sub WorkingDataGoesFromTheClientToTheFirmAndBack()
        Ui.Run(Sub()
                   Dim data As String() = {"books.qbw", "books.tlg"}
                   SetFlag("ClientFrom", 1)
                   Dim client As mainFormClient = StartClient(data)
                   ' StartClient always builds Work\Accounting Data, so the later session reopens
                   ' this same folder; gDirectory is read now so the final check can compare
                   ' against it.
                   Dim folder As String = gDirectory
                   client.password.Text = "alpha1"
                   Click(client, "btnTransferWorking")
                   ' Single() fails unless exactly one SWDContinue form is open; the push only
                   ' goes ahead once its Continue is clicked.
                   Click(Application.OpenForms.OfType(Of SWDContinue)().Single(), "btnContinue")
                   Assert.Equal(data, Names(Path.Combine(Storage, "sync", "1001", "work")))
                   ' The push moves the files: the transfer folder ends up empty, and the only
                   ' local copies left are in BackupDir.
                   Assert.Empty(Names(folder))
                   Assert.Equal(data, Names(BackupDir))
                   Assert.Equal({1, 0}, {Flag("ClientTo"), Flag("ClientFrom")})
                   client.Dispose()

                   Dim ras As String = Directory.CreateDirectory(Path.Combine(Work, "ras")).FullName
                   Dim firm As Form = Start("firm", "RAS Folder=" & ras, "9000")
                   Dim login As FirmLogin = Application.OpenForms.OfType(Of FirmLogin)().Single()
                   login.username.Text = "firmuser"
                   login.password.Text = "firmpass"
                   Click(login, "btnLogin")
                   Field(Of ComboBox)(firm, "cbRetrieves").SelectedItem = "1001 - Smith & Co"
                   Click(firm, "btnTransferRetrieveData")
                   Assert.Equal(data, Names(ras & "\work\1001"))
                   Assert.Equal(data, Names(ras & "\backup\1001\fromclient"))
                   Assert.Equal({1, 0}, {Flag("FirmFrom"), Flag("ClientTo")})
                   Field(Of ComboBox)(firm, "cbSends").SelectedItem = "1001 - Smith & Co"
                   Click(firm, "btnTransferSendToClient")
                   Assert.Equal(data, Names(Path.Combine(Storage, "sync", "1001", "toclient")))
                   ' After the send, work\1001 is gone entirely, and backup\1001\toclient keeps
                   ' the only firm-side copy.
                   Assert.False(Directory.Exists(ras & "\work\1001"))
                   Assert.Equal(data, Names(ras & "\backup\1001\toclient"))
                   Assert.Equal({1, 0}, {Flag("FirmTo"), Flag("FirmFrom")})
                   firm.Dispose()

                   ' The new session opens on the emptied folder with no files, so only the
                   ' retrieve can refill it.
                   client = StartClient({})
                   client.password.Text = "alpha1"
                   Click(client, "btnTransferRetrieve")
                   Assert.Equal(data, Names(folder))
                   Assert.Equal({1, 0}, {Flag("ClientFrom"), Flag("FirmTo")})
                   Assert.Contains(Message9, client.statusBox.Text)
               End Sub)
    End Sub
End Class
