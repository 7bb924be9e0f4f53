Imports System.Reflection

''' <summary>
''' Firm-side tests. Each one runs its body through Ui.Run, starts the firm tool with StartFirm and
''' then checks combo lists, files under the RAS folder or storage, transfer flags and the messages
''' shown.
''' </summary>
Public Class FirmTests
    Inherits ToolTest

    ''' <summary>
    ''' Root of the RAS folder for the current test. StartFirm sets it and InRas builds paths from
    ''' it, so InRas gives a usable path only after StartFirm has run.
    ''' </summary>
    Private Ras As String

    ''' <summary>
    ''' Creates work, review and backup under Work\ras before the tool starts, because the tool is
    ''' handed this folder as its RAS folder. Passing signIn:=False leaves the FirmLogin dialog
    ''' open, so a test can inspect it or log in itself.
    ''' </summary>
    Private Function StartFirm(Optional signIn As Boolean = True) As mainFormFirm
        Ras = Path.Combine(Work, "ras")
        For Each d As String In {"work", "review", "backup"}
            Directory.CreateDirectory(Path.Combine(Ras, d))
        Next
        ' Start returns a general form, and DirectCast throws InvalidCastException here if the
        ' firm tool opened anything other than mainFormFirm, such as its setup form.
        Dim firm As mainFormFirm = DirectCast(Start("firm", "RAS Folder=" & Ras, "9000"), mainFormFirm)
        If signIn Then LogIn("firmuser", "firmpass")
        Return firm
    End Function

    Private Shared Sub LogIn(user As String, password As String)
        ' Uses the default FirmLogin instance from My.Forms rather than a new one, so the fields
        ' filled are on the dialog the tool itself showed.
        Dim dialog As FirmLogin = Global.TransferTool.My.MyProject.Forms.FirmLogin
        dialog.username.Text = user
        dialog.password.Text = password
        Click(dialog, "btnLogin")
    End Sub

    ''' <summary>
    ''' Fills the main form's ID and password boxes, then clicks the named button. The defaults are
    ''' client 1001 with password alpha1, and passing "" for either lets a test reach the
    ''' empty-field messages.
    ''' </summary>
    Private Shared Sub Transfer(firm As mainFormFirm, button As String, Optional id As String = "1001", Optional password As String = "alpha1")
        firm.username.Text = id
        firm.password.Text = password
        Click(firm, button)
    End Sub

    Private Shared Function Items(firm As mainFormFirm, list As String) As String()
        ' Returns the combo's items as strings in list order, so tests can compare whole lists
        ' with Assert.Equal.
        Return Field(Of ComboBox)(firm, list).Items.Cast(Of Object).Select(Function(i) i.ToString()).ToArray()
    End Function

    Private Function InRas(ParamArray parts As String()) As String
        ' Prepends Ras to the parts. For example, InRas("backup", "1001", "fromclient") gives
        ' Ras\backup\1001\fromclient.
        Return Path.Combine({Ras}.Concat(parts).ToArray())
    End Function

    Private Shared Function LoginShown() As Boolean
        ' True only while an open FirmLogin is visible; a hidden dialog does not count.
        Return Application.OpenForms.OfType(Of FirmLogin).Any(Function(f) f.Visible)
    End Function

    ' Load shows the placeholders, the RAS folder and FirmLogin; a saved login logs in without asking.
    <Fact>
    Public Sub LoadShowsPlaceholdersAndAsksLoginUnlessSaved()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm(signIn:=False)
                   ' Before any login, every list holds its single placeholder item.
                   Assert.Equal({"Login to see clients to be retrieved"}, Items(firm, "cbRetrieves"))
                   Assert.Equal({"Login to see clients to send"}, Items(firm, "cbSends"))
                   Assert.Equal({"Login to see clients to be retrieved"}, Items(firm, "cboClients"))
                   Assert.Equal({"Login to see clients to be retrieved"}, Items(firm, "cbSRClientList"))
                   Assert.Contains("The RAS Folder is " & Ras, firm.statusBox.Text)
                   Assert.True(LoginShown())
                   ' This login is what saves up.txt. The form is then disposed and the in-memory
                   ' token, username and password are cleared, so the second Start can only rely
                   ' on the saved login.
                   LogIn("firmuser", "firmpass")
                   firm.Dispose()
                   LoginToken = "" : _strUsername = "" : _strPassword = ""
                   firm = DirectCast(Start("firm", "RAS Folder=" & Ras, "9000"), mainFormFirm)
                   ' No dialog appears this time, yet the client list and pending list are filled,
                   ' which shows the saved login was used.
                   Assert.False(LoginShown())
                   Assert.Contains("1001 - Smith & Co", Items(firm, "cbSRClientList"))
                   Assert.Equal({"No Pending Clients"}, Items(firm, "cbRetrieves"))
               End Sub)
    End Sub

    ' FirmLogin logs in and saves up.txt encrypted; a bad login is refused; Remove Encrypted Passwords asks again.
    <Fact>
    Public Sub FirmLoginSavesEncryptedLoginAndRefusesABadOne()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm(signIn:=False)
                   ' A wrong password must show the error and leave no up.txt behind, so nothing
                   ' is saved until a login succeeds.
                   LogIn("firmuser", "wrong")
                   Assert.Contains("Firm username/password was not correct", Shown())
                   Assert.False(File.Exists("up.txt"))
                   ' The main form's btnLogin reopens the dialog for the second attempt.
                   Click(firm, "btnLogin")
                   LogIn("firmuser", "firmpass")
                   Assert.Equal({"No Pending Clients"}, Items(firm, "cbSends"))
                   Assert.Contains("1003 - Lee Consulting", Items(firm, "cbSRClientList"))
                   ' up.txt is read from the working directory. Its lines are expected to be
                   ' username then password, encrypted.
                   Dim saved As String() = File.ReadAllLines("up.txt")
                   ' No line may contain "firm", so neither value is stored as plain text.
                   ' Decrypting each line with pwdEncode must give both values back in order.
                   Assert.DoesNotContain("firm", String.Join("|", saved))
                   Dim encoder As New PasswordEncoder.pwdEncode
                   Assert.Equal({"firmuser", "firmpass"}, saved.Select(Function(l) encoder.DecryptWithByteArray(l)).ToArray())
                   ' Switches to the support tab. The login panel stays hidden while logged in and
                   ' shows again once the saved login is removed.
                   Field(Of TabControl)(firm, "tabGlobalRASControl").SelectedTab = Field(Of TabPage)(firm, "tabGlobalSupport")
                   Assert.False(Field(Of Panel)(firm, "gbLogin").Visible)
                   Click(firm, "Remove_Encrypted_Passwords")
                   Assert.False(File.Exists("up.txt"))
                   Assert.True(Field(Of Panel)(firm, "gbLogin").Visible)
               End Sub)
    End Sub

    ' Retrieve Data for a client chosen in cbRetrieves pulls the review data first, then the working data,
    ' keeping aside a backup file changed since the last send to the client.
    <Fact>
    Public Sub RetrieveDataPullsReviewThenWorkingDataOfTheChosenClient()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm()
                   ' The order matters. Review data is pushed with SendOnly set, then working data
                   ' with ClientTo set, so the first Retrieve takes only the review data.
                   ClientPush("SRD", "review.qbw")
                   SetFlag("SendOnly", 1)
                   ClientPush("SWD", "books.qbw", "books.tlg")
                   SetFlag("ClientTo", 1)
                   Click(firm, "btnRefreshcbRetrieves")
                   ' Choosing the client fills the password box, which is checked before the first
                   ' Retrieve.
                   Field(Of ComboBox)(firm, "cbRetrieves").SelectedItem = "1001 - Smith & Co"
                   Assert.Equal("alpha1", firm.password.Text)
                   Click(firm, "btnTransferRetrieveData")
                   ' After the first Retrieve, review\1001 holds only the review file and the tool
                   ' reports working data. SendOnly is cleared while ClientTo stays set, so a
                   ' second Retrieve can still fetch books.
                   Assert.Equal({"review.qbw"}, Names(InRas("review", "1001")))
                   Assert.Contains("Working Data available", Shown())
                   Assert.Equal(0, Flag("SendOnly"))
                   Assert.Equal(1, Flag("ClientTo"))
                   ' FirmTo marks an earlier send to this client. The backup copy of books.qbw is
                   ' dated 30 seconds ahead, so it counts as changed since that send and must be
                   ' kept aside.
                   SetFlag("FirmTo", 1)
                   Dim live As String = Path.Combine(MakeFiles(InRas("backup", "1001", "fromclient"), {"books.qbw"}), "books.qbw")
                   File.SetLastWriteTime(live, Date.Now.AddSeconds(30))
                   Field(Of ComboBox)(firm, "cbRetrieves").SelectedItem = "1001 - Smith & Co"
                   Click(firm, "btnTransferRetrieveData")
                   ' The working files land in both work\1001 and fromclient. The earlier
                   ' books.qbw is kept in the only subfolder created under fromclient.
                   Assert.Equal({"books.qbw", "books.tlg"}, Names(InRas("work", "1001")))
                   Assert.Equal({"books.qbw", "books.tlg"}, Names(InRas("backup", "1001", "fromclient")))
                   Assert.Equal({"books.qbw"}, Names(Directory.GetDirectories(InRas("backup", "1001", "fromclient")).Single()))
                   ' The flags move from ClientTo to FirmFrom, ready for a send back to the
                   ' client.
                   Assert.Equal(1, Flag("FirmFrom"))
                   Assert.Equal(0, Flag("ClientTo"))
                   Assert.Contains(Message9, firm.statusBox.Text)
               End Sub)
    End Sub

    ' Send to Client pushes the work folder, moves it to backup\ID\toclient and flags FirmTo.
    <Fact>
    Public Sub SendToClientPushesAndMovesTheWorkFolderToBackup()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm()
                   MakeFiles(InRas("work", "1001"), {"books.qbw", "notes.txt"})
                   ' FirmFrom is set first because a send with no flag is refused, as
                   ' TransfersRefuseWhatTheRulesForbid shows.
                   SetFlag("FirmFrom", 1)
                   Transfer(firm, "btnTransferSendToClient")
                   ' The files arrive under storage sync\1001\toclient, are moved into backup, and
                   ' work\1001 is gone. The flags then switch from FirmFrom to FirmTo.
                   Assert.Equal({"books.qbw", "notes.txt"}, Names(Path.Combine(Storage, "sync", "1001", "toclient")))
                   Assert.Equal({"books.qbw", "notes.txt"}, Names(InRas("backup", "1001", "toclient")))
                   Assert.False(Directory.Exists(InRas("work", "1001")))
                   Assert.Equal(1, Flag("FirmTo"))
                   Assert.Equal(0, Flag("FirmFrom"))
                   Assert.Contains(Message9, firm.statusBox.Text)
               End Sub)
    End Sub

    ' Send to Office asks STOContinue, then pushes FSTO, moves the work folder to tooffice and flags FirmToOffice.
    <Fact>
    Public Sub SendToOfficeContinuesIntoFirmTO2()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm()
                   MakeFiles(InRas("work", "1001"), {"books.qbw"})
                   SetFlag("FirmFrom", 1)
                   Transfer(firm, "btnTransferSendToOffice")
                   ' The send stops at the STOContinue dialog; nothing reaches sync\1001\work
                   ' until btnContinue is clicked.
                   Click(Global.TransferTool.My.MyProject.Forms.STOContinue, "btnContinue")
                   Assert.Equal({"books.qbw"}, Names(Path.Combine(Storage, "sync", "1001", "work")))
                   Assert.Equal({"books.qbw"}, Names(InRas("backup", "1001", "tooffice")))
                   Assert.Equal(1, Flag("FirmToOffice"))
                   Assert.Equal(0, Flag("FirmFrom"))
               End Sub)
    End Sub

    ' The refresh buttons list the flagged clients; choosing one fills ID and password; empty ones are refused.
    <Fact>
    Public Sub RefreshListsFillIdAndPasswordAndEmptyOnesAreRefused()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm()
                   ' Each flag is set for a different client, so each list shows only its own
                   ' flagged client after the placeholder line.
                   SetFlag("ClientTo", 1, "1002")
                   SetFlag("FirmFrom", 1, "1003")
                   Click(firm, "btnRefreshcbRetrieves")
                   Click(firm, "btnRefreshcbSends")
                   Assert.Equal({"Select a Pending Client ...", "1002 - Jones Bakery"}, Items(firm, "cbRetrieves"))
                   Assert.Equal({"Select a Pending Client ...", "1003 - Lee Consulting"}, Items(firm, "cbSends"))
                   ' Index 1 is the first client after the placeholder. Selecting it fills ID 1003
                   ' and its password, gamma3.
                   Field(Of ComboBox)(firm, "cbSends").SelectedIndex = 1
                   Assert.Equal({"1003", "gamma3"}, {firm.username.Text, firm.password.Text})
                   ' An empty ID is refused with its own message. An empty password with a valid
                   ' ID gives the password message instead.
                   Transfer(firm, "btnTransferSendToClient", "", "gamma3")
                   Assert.Equal("Please enter a client ID", Shown())
                   Transfer(firm, "btnTransferRetrieveData", "1002", "")
                   Assert.Equal("Please enter a client password", Shown())
               End Sub)
    End Sub

    ' A client's secure upload is listed after Refresh and Download Documents brings it under documents\<client>.
    <Fact>
    Public Sub SecureRetrieveDownloadsAClientsUpload()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm()
                   Dim upload As String = MakeFiles(Path.Combine(Work, "Tax"), {"return.pdf"})
                   Dim docs As New RASLibrary.Documents
                   ' Logs in as client 1001 through RASLibrary and uploads return.pdf under
                   ' Tax/return.pdf, so it is pending for the firm before Refresh.
                   Dim token As String = New RASLibrary.Governance().login("1001", "alpha1", "client").token
                   For Each u As RASLibrary.uploadFilesData In docs.SS_secureUploadUrls(token, {"Tax/return.pdf"})
                       docs.upload(u.s3url, Path.Combine(upload, "return.pdf"))
                   Next
                   Click(firm, "btnRefresh")
                   Field(Of ComboBox)(firm, "cboClients").SelectedItem = "1001 - Smith & Co"
                   Click(firm, "btnDownload")
                   ' The download keeps the uploaded Tax subfolder under documents\<ID - name>.
                   ' The list then falls back to its placeholder alone.
                   Assert.Equal("data of return.pdf", File.ReadAllText(InRas("documents", "1001 - Smith & Co", "Tax", "return.pdf")))
                   Assert.Equal({"Select a Pending Client ..."}, Items(firm, "cboClients"))
               End Sub)
    End Sub

    ' Secure Send puts the selected file in the chosen client's documents from the firm.
    <Fact>
    Public Sub SecureSendUploadsTheSelectedFileForTheChosenClient()
        Ui.Run(Sub()
                   ' The file is made in Home\Downloads before the tool starts, so the Downloads
                   ' node in tvFavorites can list it.
                   MakeFiles(Path.Combine(Home, "Downloads"), {"invoice.pdf"})
                   Dim firm As mainFormFirm = StartFirm()
                   Field(Of ComboBox)(firm, "cbSRClientList").SelectedItem = "1002 - Jones Bakery"
                   Dim tree As TreeView = Field(Of TreeView)(firm, "tvFavorites")
                   Dim downloads As TreeNode = tree.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "Downloads")
                   downloads.Expand()
                   ' The file node is looked up among the Downloads node's children after it is
                   ' expanded.
                   tree.SelectedNode = downloads.Nodes.Cast(Of TreeNode).First(Function(n) n.Text = "invoice.pdf")
                   Click(firm, "btnSelect")
                   Click(firm, "btnSecureSend")
                   ' The upload lands in secure\1002\SR under the node's folder name, Downloads.
                   Assert.Equal("data of invoice.pdf", File.ReadAllText(Path.Combine(Storage, "secure", "1002", "SR", "Downloads", "invoice.pdf")))
                   Assert.Contains("Upload(s) Complete", firm.statusBox.Text)
               End Sub)
    End Sub

    ' Send Diagnostics needs an ID, port tests fail here, ticket and management need login, the ID entry can be shown.
    <Fact>
    Public Sub SupportButtons()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm(signIn:=False)
                   Click(firm, "btnSupportDiagsLogs")
                   ' With no ID entered, diagnostics are refused. After the ID entry is shown and
                   ' 1001 is typed, the log in AppDir and senddiagsfirm.txt go to logs\1001.
                   Assert.Equal("Please indicate ID in Transfer Accounting Data tab", Shown())
                   Click(firm, "ShowClientIDPasswordEntry")
                   Assert.True(firm.username.Visible AndAlso firm.password.Visible)
                   firm.username.Text = "1001"
                   File.WriteAllText(Path.Combine(AppDir, "FirmTool.log"), "earlier transfers")
                   Click(firm, "btnSupportDiagsLogs")
                   Assert.Equal("Logs have been sent", Shown())
                   Assert.Equal({"FirmTool.log", "senddiagsfirm.txt"}, Names(Path.Combine(Storage, "logs", "1001")))
                   ' Each port test is expected to report FAILED in this test setup.
                   For Each port As String In {"btnSupportTransferPort", "btnSupportSecureSendPort", "btnSupportHostingPort"}
                       Click(firm, port)
                       Assert.Contains("FAILED", Shown())
                   Next
                   Click(firm, "btnSupportTicket")
                   Assert.Equal("Click Login button above", Shown())
                   ' The message box is dismissed before the next click, so the second check reads
                   ' a fresh message.
                   Click(Global.TransferTool.My.MyProject.Forms.MyMessageBox, "btnOK")
                   Click(firm, "btnRASMgmt")
                   Assert.Equal("Click Login button above", Shown())
               End Sub)
    End Sub

    ' The desktop sharing buttons start Splashtop, SplashtopSOS, Netviewer and nvClient.
    <Fact>
    Public Sub DesktopSharingStartsItsPrograms()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm(signIn:=False)
                   Click(firm, "btnSplashtop")
                   ' Each check looks up the started program by part of its file name and expects
                   ' the full name or its arguments in what was launched.
                   Assert.Contains("Splashtop_Business_Win_INSTALLER.exe", Launched("Splashtop_Business_Win_INSTALLER.exe"))
                   Click(firm, "btnSplashClient")
                   Assert.Contains("SplashtopSOS.exe /s /i", Launched("SplashtopSOS.exe"))
                   Click(firm, "btnNV")
                   Assert.Contains("netviewerB_o2o$vtnr=26837.exe", Launched("netviewerB"))
                   Click(firm, "btnNVClient")
                   Assert.Contains("nvClient.exe", Launched("nvClient.exe"))
               End Sub)
    End Sub

    ' Reconfigure opens the setup form and Cancel keeps the folders; Task Manager starts; Tool Version shows the build.
    <Fact>
    Public Sub MenuReconfigureTaskManagerAndToolVersion()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm(signIn:=False)
                   Click(firm, "Reconfigure")
                   Dim setup As frmSetupFirm = Global.TransferTool.My.MyProject.Forms.frmSetupFirm
                   Assert.True(setup.Visible)
                   ' The setup form opens filled with the current RAS folder. Cancel hides it and
                   ' gDirectory still points at Ras\work.
                   Assert.Equal(Ras, setup.RASFolderField.Text)
                   Click(setup, "btnCancel")
                   Assert.False(setup.Visible)
                   Assert.Equal(Ras & "\work", gDirectory)
                   Click(firm, "TaskMgr")
                   Assert.Contains("taskmgr.exe", Launched("taskmgr.exe"))
                   Click(firm, "Tool_Version")
                   ' The version message must begin with "Build: " followed by BuildDate.
                   Assert.StartsWith("Build: " & BuildDate, Shown())
               End Sub)
    End Sub

    ' A double-click on the status box opens ShowAllStatusBox with the messages so far.
    <Fact>
    Public Sub StatusDoubleClickShowsAllMessages()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm(signIn:=False)
                   ' Retrieving with nothing flagged puts Message7 in the status box, so the full
                   ' status window has a message to show.
                   Transfer(firm, "btnTransferRetrieveData")
                   ' The "OnDoubleClick" argument makes the helper raise a double-click rather
                   ' than a click.
                   Click(firm, "statusBox", "OnDoubleClick")
                   Dim all As ShowAllStatusBox = Global.TransferTool.My.MyProject.Forms.ShowAllStatusBox
                   Assert.True(all.Visible)
                   Assert.Contains(Message7, all.statusBox.Text)
               End Sub)
    End Sub

    ' Refused: nothing flagged, a work folder in the way (kept by a review retrieve), an empty work folder, a wrong
    ' password, a transfer running.
    <Fact>
    Public Sub TransfersRefuseWhatTheRulesForbid()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm(signIn:=False)
                   ' With nothing flagged, Retrieve gets Message7, and so does Send even when a
                   ' work folder exists.
                   Transfer(firm, "btnTransferRetrieveData")
                   Assert.Contains(Message7, firm.statusBox.Text)
                   MakeFiles(InRas("work", "1001"), {"books.qbw"})
                   Transfer(firm, "btnTransferSendToClient")
                   Assert.Contains(Message7, firm.statusBox.Text)
                   ' Once ClientTo is set, the existing work\1001 blocks the retrieve with a
                   ' warning.
                   SetFlag("ClientTo", 1)
                   Transfer(firm, "btnTransferRetrieveData")
                   Assert.Contains("WARNING: A work folder exists", firm.statusBox.Text)
                   ' A review-only retrieve with SendOnly set still runs and leaves the files in
                   ' work\1001 untouched.
                   ClientPush("SRD", "review.qbw")
                   SetFlag("SendOnly", 1)
                   Transfer(firm, "btnTransferRetrieveData")
                   Assert.Equal({"books.qbw"}, Names(InRas("work", "1001")))
                   ' An emptied work\1001 with FirmFrom set makes the send fail with Message8.
                   File.Delete(InRas("work", "1001", "books.qbw"))
                   SetFlag("FirmFrom", 1)
                   Transfer(firm, "btnTransferSendToClient")
                   Assert.Contains(Message8, firm.statusBox.Text)
                   ' A wrong password gives Message3 and clears neither flag.
                   Transfer(firm, "btnTransferRetrieveData", password:="wrong")
                   Assert.Contains(Message3, firm.statusBox.Text)
                   Assert.Equal({1, 1}, {Flag("ClientTo"), Flag("FirmFrom")})
                   ' NoClick = 1 stands for a transfer in progress, so every transfer button and
                   ' Reconfigure are refused. It is set back to 0 at the end.
                   NoClick = 1
                   For Each b As String In {"btnTransferRetrieveData", "btnTransferSendToClient", "btnTransferSendToOffice"}
                       Transfer(firm, b)
                       Assert.Equal("You can not use this button" & vbLf & "while a transfer is in progress", Shown())
                   Next
                   Click(firm, "Reconfigure")
                   Assert.Equal("You can not use this utility" & vbLf & "while a transfer is in progress", Shown())
                   NoClick = 0
               End Sub)
    End Sub

    ' ChooseSyncFolder takes the folder holding the most recently saved data file, review on ties, whatever
    ' the machine's date format.
    <Fact>
    Public Sub ChooseSyncFolderTakesTheNewestDataFolder()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm(signIn:=False)
                   gUser = "1001"
                   ' ChooseSyncFolder is private, so it is called on the form by reflection. gUser
                   ' above selects client 1001.
                   Dim choose As Func(Of String) = Function() CStr(GetType(mainFormFirm).GetMethod("ChooseSyncFolder", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(firm, Nothing))
                   ' Makes books.qbw in the given folder and backdates its write time by the given
                   ' number of days.
                   Dim saved As Action(Of String, Integer) = Sub(folder, days) File.SetLastWriteTime(Path.Combine(MakeFiles(folder, {"books.qbw"}), "books.qbw"), Date.Now.AddDays(-days))
                   Dim review As String = gReviewDirectory & "\1001"
                   Dim fromclient As String = gBackupDirectory & "\1001\fromclient\"
                   Dim toclient As String = gBackupDirectory & "\1001\toclient\"
                   ' With no data file anywhere, the review folder is returned. The review path
                   ' has no trailing backslash, while both backup paths end in one.
                   Assert.Equal(review, choose())
                   ' The ages are review 5 days, fromclient 2 and toclient 3, so fromclient is
                   ' newest. Moving toclient to 1 day makes it newest. Setting review to 1 day
                   ' ties it with toclient, and review wins the tie.
                   saved(InRas("review", "1001"), 5)
                   saved(InRas("backup", "1001", "fromclient"), 2)
                   saved(InRas("backup", "1001", "toclient"), 3)
                   Assert.Equal(fromclient, choose())
                   saved(InRas("backup", "1001", "toclient"), 1)
                   Assert.Equal(toclient, choose())
                   saved(InRas("review", "1001"), 1)
                   Assert.Equal(review, choose())
                   Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                   ' Under en-GB, review is reset to 5 days old while toclient stays at 1 day, so
                   ' toclient must still win. The culture is restored before the assert, so a
                   ' failing assert does not leave en-GB on the thread.
                   Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
                   saved(InRas("review", "1001"), 5)
                   Dim dayFirst As String = choose()
                   Threading.Thread.CurrentThread.CurrentCulture = culture
                   Assert.Equal(toclient, dayFirst)
               End Sub)
    End Sub

    ' A secure download whose path climbs out of the client folder is not written.
    <Fact>
    Public Sub SecureDownloadOutsideTheClientFolderIsNotWritten()
        Ui.Run(Sub()
                   Dim firm As mainFormFirm = StartFirm()
                   ' Creates the client's SS folder and writes evil.txt at the secure storage
                   ' root, two levels above SS.
                   Dim pending As String = Directory.CreateDirectory(Path.Combine(Storage, "secure", "1001", "SS")).FullName
                   File.WriteAllText(Path.Combine(Storage, "secure", "evil.txt"), "evil")
                   ' The name given to touch ends in ..\..\evil.txt, so the pending entry points
                   ' two levels up, out of the client's folder.
                   Process.Start(New ProcessStartInfo("touch", """" & pending & "/..\..\evil.txt""") With {.UseShellExecute = False}).WaitForExit()
                   Click(firm, "btnRefresh")
                   Field(Of ComboBox)(firm, "cboClients").SelectedItem = "1001 - Smith & Co"
                   Click(firm, "btnDownload")
                   ' The download reports completion but lists no downloaded file, and no evil.txt
                   ' appears in the RAS root.
                   Assert.Contains("Download(s) complete.", firm.statusBox.Text)
                   Assert.DoesNotContain("Downloaded:", firm.statusBox.Text)
                   Assert.False(File.Exists(InRas("evil.txt")))
               End Sub)
    End Sub
End Class
