Imports System.Reflection

''' <summary>
''' Checks the form's transfers against the sync control and the document services. Each test sets
''' transfer flags, enters the password the sync control accepts for client 1001, clicks, and reads
''' back the storage channels, the backup and archive folders and the flags.
''' </summary>
Public Class ClientTransferTests
    Inherits ToolTest

    ' Load shows the Client ID; a missing transfer folder is reported; UpdateFlag=1 opens the update page.
    <Fact>
    Public Sub LoadShowsTheClientIdAndReportsAMissingFolder()
        Ui.Run(Sub()
                   ' UpdateFlag = 1 makes the load open the update page, and the message box names
                   ' the address it tried.
                   SetFlag("UpdateFlag", 1)
                   Dim client As Form = Start("client", "1001", Path.Combine(Work, "missing"), "All", "9000")
                   Assert.StartsWith("My Client ID is 1001", Field(Of TextBox)(client, "statusBox").Text)
                   Assert.Contains("UpdateTool/1001", Shown())
                   Click(client, "statusBox", "OnDoubleClick")
                   ' Message10 reports the missing folder, and the full history keeps it even
                   ' after the box is cleared.
                   Assert.Contains(Message10, Opened(Of ShowAllStatusBox).statusBox.Text)
               End Sub)
    End Sub

    ' Send Review Data copies the data to backup, pushes it and flags SendOnly; an empty file's progress (0 of 0
    ' bytes) leaves the bar as it is.
    <Fact>
    Public Sub SendReviewDataBacksUpPushesAndFlagsSendOnly()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw", "books.tlg"})
                   client.password.Text = "alpha1"
                   ' The review send is pushed as "SRD", which the sync control's channel table
                   ' maps to the review channel checked below.
                   Click(client, "btnTransferReview")
                   ' Both files are copied to the backup before the push, and the transfer folder
                   ' keeps them.
                   Assert.Equal({"books.qbw", "books.tlg"}, Names(BackupDir))
                   Assert.Equal({"books.qbw", "books.tlg"}, Names(Path.Combine(Storage, "sync", "1001", "review")))
                   Assert.Equal(1, Flag("SendOnly"))
                   Assert.Contains(Message9, client.statusBox.Text)
                   ' The handler is private, so it is reached by reflection and called the way the
                   ' control's Progress event would call it.
                   Dim progress As MethodInfo = GetType(mainFormClient).GetMethod("AxRAClient1_Progress", BindingFlags.Instance Or BindingFlags.NonPublic)
                   ' The sync control reports at least one byte per copied file, so an event of 0
                   ' of 0 bytes can only be produced by calling the handler directly. If the
                   ' handler threw here, Invoke would fail the test.
                   progress.Invoke(client, {Nothing, New AxSyncClientLib._IRAClientEvents_ProgressEvent With {.state = SyncClientLib.State.stSendingCopy, .filename = "empty.qbw"}})
                   Assert.Equal(0, Field(Of ProgressBar)(client, "FileProgressBar").Value)
               End Sub)
    End Sub

    ' With SendFromBackup=1 the old backup is archived, the backup refreshed and pushed from, the flag cleared.
    <Fact>
    Public Sub SendFromBackupArchivesTheBackupAndPushesFromIt()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw"})
                   ' An earlier backup file is present, so SendFromBackup has something to
                   ' archive.
                   MakeFiles(BackupDir, {"old.qbw"})
                   SetFlag("SendFromBackup", 1)
                   client.password.Text = "alpha1"
                   Click(client, "btnTransferReview")
                   Assert.Equal({"old.qbw"}, Names(ArchiveDir))
                   Assert.Equal({"books.qbw"}, Names(BackupDir))
                   Assert.Equal({"books.qbw"}, Names(Sync("review")))
                   ' The log shows that the push read from the backup folder rather than from
                   ' gDirectory.
                   Assert.Contains("SyncDirectory = " & BackupDir, File.ReadAllText(Path.Combine(AppDir, "ClientTool.log")))
                   Assert.Equal(0, Flag("SendFromBackup"))
                   Assert.Equal(1, Flag("SendOnly"))
               End Sub)
    End Sub

    ' Send Working Data through SWDContinue pushes "SWD", moves the files to backup and flips the flags.
    <Fact>
    Public Sub SendWorkingDataPushesMovesToBackupAndFlagsClientTo()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw", "books.tlg"})
                   ' A working-data send needs ClientFrom = 1; without it the send is refused with
                   ' Message7, as TransfersWithoutTheirFlagAreRefused shows.
                   SetFlag("ClientFrom", 1)
                   client.password.Text = "alpha1"
                   Click(client, "btnTransferWorking")
                   ' The working send asks first through SWDContinue, and nothing is pushed until
                   ' Continue is clicked.
                   Click(Opened(Of SWDContinue), "btnContinue")
                   ' "SWD" maps to the work channel in the sync control's table.
                   Assert.Equal({"books.qbw", "books.tlg"}, Names(Sync("work")))
                   ' Unlike the review send, this send moves the files, emptying the transfer
                   ' folder into the backup.
                   Assert.Empty(Names(gDirectory))
                   Assert.Equal({"books.qbw", "books.tlg"}, Names(BackupDir))
                   Assert.Equal(1, Flag("ClientTo"))
                   Assert.Equal(0, Flag("ClientFrom"))
                   Assert.Contains(Message9, client.statusBox.Text)
               End Sub)
    End Sub

    ' Retrieve Data pulls what the firm pushed ("FSTC") into the transfer folder and flips the flags.
    <Fact>
    Public Sub RetrieveDataPullsWhatTheFirmSentAndFlagsClientFrom()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({})
                   ' FSTC and RWD share the toclient channel in the sync control's table, so the
                   ' firm's push is what the client's retrieve finds.
                   Push("FSTC", MakeFiles(Path.Combine(Work, "firm"), {"books.qbw", "report.pdf"}))
                   ' FirmTo = 1 marks a firm batch waiting to be retrieved; the retrieve clears it
                   ' and sets ClientFrom.
                   SetFlag("FirmTo", 1)
                   client.password.Text = "alpha1"
                   Click(client, "btnTransferRetrieve")
                   Assert.Equal({"books.qbw", "report.pdf"}, Names(gDirectory))
                   Assert.Equal(1, Flag("ClientFrom"))
                   Assert.Equal(0, Flag("FirmTo"))
                   Assert.Contains(Message9, client.statusBox.Text)
               End Sub)
    End Sub

    ' My Data lists the data that will be sent and stores files aside.
    <Fact>
    Public Sub MyDataListsTheDataToSendAndStoresFilesAside()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw", "notes.txt"})
                   Click(client, "btnTransferMyData")
                   Dim myData As moveStorage = Opened(Of moveStorage)()
                   Dim data As ListBox = Field(Of ListBox)(myData, "lstFrom")
                   ' The names are sorted before comparing, so the check does not depend on the
                   ' order the form lists them.
                   Assert.Equal({"books.qbw", "notes.txt"}, data.Items.Cast(Of String).OrderBy(Function(n) n))
                   data.SelectedItem = "notes.txt"
                   ' Move To takes the selected file out of gDirectory into storage and lists it
                   ' on the right.
                   Click(myData, "btnMoveTo")
                   Assert.Equal({"notes.txt"}, Names(StorageDir))
                   Assert.Equal({"books.qbw"}, Names(gDirectory))
                   Assert.Equal({"notes.txt"}, Field(Of ListBox)(myData, "lstTo").Items.Cast(Of String))
                   data.SelectedItem = "books.qbw"
                   Click(myData, "btnOpen")
                   ' The test expects the start to fail and the form to name the full path of the
                   ' file in its message.
                   Assert.Equal("Could not start " & gDirectory & "\books.qbw", Shown())
               End Sub)
    End Sub

    ' Secure Send adds files from both trees, clears, and uploads the list to the stand-in storage;
    ' an open file is caught though another name begins with its own; a locked sender.log is an upload issue.
    <Fact>
    Public Sub SecureSendAddsFromTheTreesAndUploadsTheList()
        Ui.Run(Sub()
                   ' Downloads holds c.txt directly plus two subfolders, and Letters holds a.doc
                   ' and a.docx, where a.doc is a prefix of the other name.
                   Dim downloads As String = MakeFiles(Path.Combine(Home, "Downloads"), {"c.txt"})
                   Dim tax As String = MakeFiles(Path.Combine(downloads, "Tax"), {"a.pdf", "b.pdf"})
                   Dim letters As String = MakeFiles(Path.Combine(downloads, "Letters"), {"a.doc", "a.docx"})
                   Dim client As mainFormClient = StartClient({})
                   client.tabGlobalLORVIROControl.SelectedTab = client.tabGlobalSecureSend
                   Dim list As ListView = Field(Of ListView)(client, "lvSecureSend")
                   Dim favorites As TreeView = Field(Of TreeView)(client, "tvFavorites")
                   ' Reveal expands the favourites tree down to Tax; Select then adds every file
                   ' of that folder, named folder\file.
                   favorites.SelectedNode = Reveal(favorites.Nodes, tax)
                   Click(client, "btnSelect")
                   Assert.Equal({"Tax\a.pdf", "Tax\b.pdf"}, Texts(list))
                   Click(client, "btnClear")
                   Assert.Empty(Texts(list))
                   favorites.SelectedNode = Reveal(favorites.Nodes, Path.Combine(downloads, "c.txt"))
                   ' A double-click on a file node adds just that file.
                   Click(client, "tvFavorites", "OnDoubleClick")
                   Click(client, "btnAll")
                   ' The all-folders tree reached through btnAll offers the same folder, and
                   ' selecting it there adds its files too.
                   Dim all As TreeView = Field(Of TreeView)(client, "tvAll")
                   all.SelectedNode = Reveal(all.Nodes, tax)
                   Click(client, "btnSelect")
                   Assert.Equal({"Downloads\c.txt", "Tax\a.pdf", "Tax\b.pdf"}, Texts(list))
                   list.FindItemWithText("Tax\b.pdf").Selected = True
                   ' Delete removes only the selected item.
                   Click(client, "btnDelete")
                   Assert.Equal({"Downloads\c.txt", "Tax\a.pdf"}, Texts(list))
                   client.password.Text = "alpha1"
                   ' The upload keeps each file's folder name: Tax\a.pdf lands in SS/Tax and
                   ' Downloads\c.txt in SS/Downloads, and a successful send empties the list.
                   Click(client, "btnSecureSend")
                   Dim sent As String = Path.Combine(Storage, "secure", "1001", "SS")
                   Assert.Equal({"a.pdf"}, Names(Path.Combine(sent, "Tax")))
                   Assert.Equal({"c.txt"}, Names(Path.Combine(sent, "Downloads")))
                   Assert.Empty(Texts(list))
                   Assert.Contains("documents from client 1001", File.ReadAllText(Path.Combine(Storage, "notifications.log")))
                   ' The sender log is stored as sender.last.log and must mention the sent file.
                   Assert.Contains("c.txt", File.ReadAllText(Path.Combine(Storage, "logs", "1001", "sender.last.log")))
                   ' a.docx is added before a.doc, so a later name begins with the held file's
                   ' whole name; the open-file check must still catch a.doc.
                   For Each name As String In {"a.docx", "a.doc"}
                       favorites.SelectedNode = Reveal(favorites.Nodes, Path.Combine(letters, name))
                       Click(client, "tvFavorites", "OnDoubleClick")
                   Next
                   ' FileShare.None holds a.doc open exclusively for the length of the click, so
                   ' the send finds it in use.
                   Using New FileStream(Path.Combine(letters, "a.doc"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                       Click(client, "btnSecureSend")
                   End Using
                   Assert.Equal("Please close any open documents and try again", Shown())
                   ' Holding sender.log open in the same way makes the upload fail, which the
                   ' status box reports as an upload issue.
                   Using New FileStream(Path.Combine(AppDir, "sender.log"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                       Click(client, "btnSecureSend")
                   End Using
                   Assert.Contains("Upload Issue", client.statusBox.Text)
               End Sub)
    End Sub

    ' Favourite folders saved by SSFavFolders go to folders.txt and into the favourites tree.
    <Fact>
    Public Sub FavoriteFoldersAreSavedAndShownInTheFavoritesTree()
        Ui.Run(Sub()
                   ' MakeFiles with no names only creates the folder and returns its path.
                   Dim folder As String = MakeFiles(Path.Combine(Work, "Clients"), {})
                   Dim client As mainFormClient = StartClient({})
                   Click(client, "btnFavFolders")
                   Opened(Of SSFavFolders).lstFolders.Items.Add(folder)
                   Click(Opened(Of SSFavFolders), "btnSave")
                   ' folders.txt is read by a relative path, so it is found in the current
                   ' directory, where the save wrote it.
                   Assert.Equal({folder}, File.ReadAllLines("folders.txt"))
                   ' The saved folder appears as a favourites node whose Tag is the folder path.
                   Assert.Contains(Field(Of TreeView)(client, "tvFavorites").Nodes.Cast(Of TreeNode), Function(n) CStr(n.Tag) = folder)
                   Click(client, "btnFavFolders")
                   ' Reopening the dialog loads the saved list back.
                   Assert.Equal({folder}, Opened(Of SSFavFolders).lstFolders.Items.Cast(Of String))
               End Sub)
    End Sub

    ' Secure Retrieve downloads what the firm uploaded into LORVIRO Secure Documents and the tree shows it.
    <Fact>
    Public Sub SecureRetrieveDownloadsTheFirmsDocuments()
        Ui.Run(Sub()
                   ' The firm's upload puts Tax/a.pdf in the secure storage for client 1001 before
                   ' the client form starts.
                   FirmUpload("Tax/a.pdf")
                   Dim client As mainFormClient = StartClient({})
                   client.password.Text = "alpha1"
                   Click(client, "btnSecureRetrieve")
                   Dim documents As String = Path.Combine(Home, "My Documents", "LORVIRO Secure Documents")
                   ' MakeFiles writes "data of <name>" into each file, so this content proves the
                   ' download is the firm's file. The name's Tax/ part becomes a subfolder.
                   Assert.Equal("data of a.pdf", File.ReadAllText(Path.Combine(documents, "Tax", "a.pdf")))
                   Assert.Contains("Download(s) complete.", client.statusBox.Text)
                   ' Downloaded documents are removed from the client's secure storage, leaving no
                   ' file there.
                   Assert.Empty(Directory.GetFiles(Path.Combine(Storage, "secure", "1001"), "*", SearchOption.AllDirectories))
                   Dim tree As TreeView = Field(Of TreeView)(client, "tvMyDocuments")
                   Assert.NotNull(Reveal(tree.Nodes, Path.Combine(documents, "Tax", "a.pdf")))
               End Sub)
    End Sub

    ' Rules: a transfer whose flag is missing or taken is refused with Message7 and nothing moves.
    <Fact>
    Public Sub TransfersWithoutTheirFlagAreRefused()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw"})
                   client.password.Text = "alpha1"
                   ' A set ClientTo or FirmTo means a batch is already waiting, so the review send
                   ' is refused; each flag is cleared again before the next turn.
                   For Each taken As String In {"ClientTo", "FirmTo"}
                       SetFlag(taken, 1)
                       Click(client, "btnTransferReview")
                       Assert.Contains(Message7, client.statusBox.Text)
                       SetFlag(taken, 0)
                   Next
                   ' With every flag at 0, both the working send (which needs ClientFrom) and the
                   ' retrieve (with no firm batch waiting) are refused.
                   Click(client, "btnTransferWorking")
                   Click(Opened(Of SWDContinue), "btnContinue")
                   Assert.Contains(Message7, client.statusBox.Text)
                   Click(client, "btnTransferRetrieve")
                   Assert.Contains(Message7, client.statusBox.Text)
                   ' The sync folder is created on a push or pull's first channel lookup, so its
                   ' absence proves none of them reached the storage.
                   Assert.False(Directory.Exists(Path.Combine(Storage, "sync")))
                   Assert.Equal({"books.qbw"}, Names(gDirectory))
                   Assert.Equal(0, Flag("SendOnly") + Flag("ClientTo") + Flag("ClientFrom"))
               End Sub)
    End Sub

    ' A retrieve of the firm's send-only batch sets FirmFrom instead of ClientFrom.
    <Fact>
    Public Sub RetrieveOfASendOnlyBatchFlagsFirmFrom()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({})
                   Push("FSTC", MakeFiles(Path.Combine(Work, "firm"), {"books.qbw"}))
                   ' FirmSendOnly = 1 marks the batch as send-only, so the retrieve sets FirmFrom
                   ' and leaves ClientFrom at 0.
                   SetFlag("FirmTo", 1) : SetFlag("FirmSendOnly", 1)
                   client.password.Text = "alpha1"
                   Click(client, "btnTransferRetrieve")
                   Assert.Equal({"books.qbw"}, Names(gDirectory))
                   Assert.Equal(1, Flag("FirmFrom"))
                   Assert.Equal(0, Flag("FirmTo") + Flag("ClientFrom"))
               End Sub)
    End Sub

    ' Rules: an empty transfer folder is not sent (Message8), by either send.
    <Fact>
    Public Sub AnEmptyFolderIsNotSent()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({})
                   ' ClientFrom = 1 lets the working send pass the flag rule and reach the
                   ' empty-folder check.
                   SetFlag("ClientFrom", 1)
                   client.password.Text = "alpha1"
                   Click(client, "btnTransferReview")
                   Assert.Contains(Message8, client.statusBox.Text)
                   Click(client, "btnTransferWorking")
                   Click(Opened(Of SWDContinue), "btnContinue")
                   Assert.Contains(Message8, client.statusBox.Text)
                   Assert.Equal(0, Flag("SendOnly") + Flag("ClientTo"))
                   ' The refused working send leaves ClientFrom as it was.
                   Assert.Equal(1, Flag("ClientFrom"))
               End Sub)
    End Sub

    ' Rules: a file held open by another program stops either send with Message5.
    <Fact>
    Public Sub AFileHeldOpenStopsTheSend()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw", "books.tlg"})
                   SetFlag("ClientFrom", 1)
                   client.password.Text = "alpha1"
                   ' books.tlg is held open exclusively during both sends, and each stops with
                   ' Message5 before anything is copied to the backup.
                   Using New FileStream(Path.Combine(gDirectory, "books.tlg"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                       Click(client, "btnTransferReview")
                       Assert.Contains(Message5, client.statusBox.Text)
                       Click(client, "btnTransferWorking")
                       Click(Opened(Of SWDContinue), "btnContinue")
                       Assert.Contains(Message5, client.statusBox.Text)
                   End Using
                   Assert.Empty(Names(BackupDir))
                   Assert.Equal(0, Flag("SendOnly") + Flag("ClientTo"))
               End Sub)
    End Sub

    ' Rules: a wrong password is reported by the transfers (Message3) and by Secure Send, also after an earlier login.
    <Fact>
    Public Sub AWrongPasswordIsReported()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw"})
                   client.password.Text = "wrong"
                   Click(client, "btnTransferReview")
                   ' The sync control rejects the password, and the status box then holds Message3
                   ' alone.
                   Assert.Equal(Message3, client.statusBox.Text.Trim())
                   Assert.Equal(0, Flag("SendOnly"))
                   Assert.Empty(Names(Sync("review")))
                   client.password.Text = "alpha1"
                   ' A successful secure retrieve comes first, so the later failure is checked
                   ' after an earlier login.
                   Click(client, "btnSecureRetrieve")
                   client.password.Text = "wrong"
                   ' The list is filled directly: an item text in the folder\file form and a Tag
                   ' with the file's full path, like the items Select adds.
                   Field(Of ListView)(client, "lvSecureSend").Items.Add("Accounting Data\books.qbw").Tag = Path.Combine(gDirectory, "books.qbw")
                   Click(client, "btnSecureSend")
                   Assert.Equal("ID or password was not correct", Shown())
                   Assert.Contains(Message3, client.statusBox.Text)
               End Sub)
    End Sub

    ' Rules: an empty password is refused by every transfer, an empty list by Secure Send.
    <Fact>
    Public Sub AnEmptyPasswordOrListIsRefused()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw"})
                   For Each button As String In {"btnTransferReview", "btnTransferWorking", "btnTransferRetrieve", "btnSecureSend", "btnSecureRetrieve"}
                       ' Any box left from the previous button is closed, so Shown() reads the one
                       ' this click produced.
                       Opened(Of MyMessageBox)(False)?.Close()
                       Click(client, button)
                       Assert.Equal("Please enter a password", Shown())
                   Next
                   client.password.Text = "alpha1"
                   Click(client, "btnSecureSend")
                   Assert.Equal("Please select files to send", Shown())
                   ' The empty password stopped the working send before it could ask through
                   ' SWDContinue.
                   Assert.Null(Opened(Of SWDContinue)(False))
                   Assert.False(Directory.Exists(Path.Combine(Storage, "sync")))
               End Sub)
    End Sub

    ' Rules: with "QBWs only" just the .qbw files are listed, backed up and pushed.
    <Fact>
    Public Sub QbwsOnlySendsJustTheQbwFiles()
        Ui.Run(Sub()
                   ' The second argument picks the files-to-send setting. With "QBWs only",
                   ' notes.txt must stay out of the backup, the review channel and the My Data
                   ' list.
                   Dim client As mainFormClient = StartClient({"books.qbw", "notes.txt"}, "QBWs only")
                   client.password.Text = "alpha1"
                   Click(client, "btnTransferReview")
                   Assert.Equal({"books.qbw"}, Names(BackupDir))
                   Assert.Equal({"books.qbw"}, Names(Sync("review")))
                   Click(client, "btnTransferMyData")
                   Assert.Equal({"books.qbw"}, Field(Of ListBox)(Opened(Of moveStorage), "lstFrom").Items.Cast(Of String))
               End Sub)
    End Sub

    ' Rules: an up-to-date backup is not copied again; one older than the live file is, also by less than an hour.
    <Fact>
    Public Sub OnlyAStaleBackupIsRecopied()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw"})
                   Dim live As String = Path.Combine(gDirectory, "books.qbw")
                   Dim backup As String = Path.Combine(MakeFiles(BackupDir, {"books.qbw"}), "books.qbw")
                   File.WriteAllText(backup, "earlier copy")
                   ' The backup is given the live file's exact write time, so it counts as up to
                   ' date and keeps its own content.
                   File.SetLastWriteTime(backup, File.GetLastWriteTime(live))
                   client.password.Text = "alpha1"
                   Click(client, "btnTransferReview")
                   Assert.Equal("earlier copy", File.ReadAllText(backup))
                   ' The live file is now two hours newer, so the send recopies it over the
                   ' backup.
                   File.SetLastWriteTime(live, Date.Now.AddHours(2))
                   Click(client, "btnTransferReview")
                   Assert.Equal("data of books.qbw", File.ReadAllText(backup))
                   File.WriteAllText(live, "changed")
                   ' The live file is only 30 minutes newer this time, yet it must still be
                   ' recopied, so the comparison is not rounded to the hour.
                   File.SetLastWriteTime(live, File.GetLastWriteTime(backup).AddMinutes(30))
                   Click(client, "btnTransferReview")
                   Assert.Equal("changed", File.ReadAllText(backup))
               End Sub)
    End Sub

    ' Rules: a backup copy newer than the live file is archived before the send makes a fresh one.
    <Fact>
    Public Sub ABackupNewerThanTheLiveFileIsArchived()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw"})
                   ' The live file is made three hours old, so the backup written just after it is
                   ' newer than the live file.
                   File.SetLastWriteTime(Path.Combine(gDirectory, "books.qbw"), Date.Now.AddHours(-3))
                   File.WriteAllText(Path.Combine(MakeFiles(BackupDir, {}), "books.qbw"), "newer copy")
                   client.password.Text = "alpha1"
                   Click(client, "btnTransferReview")
                   ' The newer backup copy is moved to the archive, and the backup then receives
                   ' the live file's content.
                   Assert.Equal("newer copy", File.ReadAllText(Path.Combine(ArchiveDir, "books.qbw")))
                   Assert.Equal("data of books.qbw", File.ReadAllText(Path.Combine(BackupDir, "books.qbw")))
                   Assert.Equal(1, Flag("SendOnly"))
               End Sub)
    End Sub

    ' Rules: IsPathInsideFolder keeps downloads inside the documents folder.
    <Fact>
    Public Sub OnlyPathsInsideTheDocumentsFolderPass()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({})
                   Dim inside As MethodInfo = GetType(mainFormClient).GetMethod("IsPathInsideFolder", BindingFlags.Instance Or BindingFlags.NonPublic)
                   Dim docs As String = Path.Combine(Home, "My Documents", "LORVIRO Secure Documents")
                   ' Called as IsPathInsideFolder(folder, path): a file under the folder passes.
                   Assert.True(CBool(inside.Invoke(client, {docs, docs & "\Tax\a.pdf"})))
                   ' A path that climbs out with .. must fail once its parts are resolved.
                   Assert.False(CBool(inside.Invoke(client, {docs, docs & "\..\..\evil.pdf"})))
                   ' A sibling folder whose name only begins with the folder's name must fail, so
                   ' a bare prefix comparison of the strings would not be enough.
                   Assert.False(CBool(inside.Invoke(client, {docs, docs & "2\a.pdf"})))
               End Sub)
    End Sub

    ' Rules: the transfer buttons and My Data are refused while a transfer runs.
    <Fact>
    Public Sub ButtonsAreRefusedWhileATransferRuns()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw"})
                   client.password.Text = "alpha1"
                   NoClick = 1
                   For Each button As String In {"btnTransferReview", "btnTransferWorking", "btnTransferRetrieve"}
                       Opened(Of MyMessageBox)(False)?.Close()
                       Click(client, button)
                       ' The three transfer buttons refuse with the button message, while My Data
                       ' below uses the utility message.
                       Assert.Equal("You can not use this button" & vbLf & "while a transfer is in progress", Shown())
                   Next
                   Click(client, "btnTransferMyData")
                   Assert.Equal("You can not use this utility" & vbLf & "while a transfer is in progress", Shown())
                   ' Neither the working send's question nor the My Data dialog opened, and
                   ' nothing was backed up.
                   Assert.Null(Opened(Of SWDContinue)(False))
                   Assert.Null(Opened(Of moveStorage)(False))
                   Assert.Empty(Names(BackupDir))
               End Sub)
    End Sub

    ''' <summary>
    ''' Gives client 1001's channel folder, laid out the way the sync control writes it:
    ''' sync/&lt;Username&gt;/&lt;channel&gt;.
    ''' </summary>
    Private Shared Function Sync(channel As String) As String
        Return Path.Combine(Storage, "sync", "1001", channel)
    End Function

    ''' <summary>
    ''' Finds the first visible form of type T, skipping hidden ones. With must left True the test
    ''' fails when none is open; pass False to check that a form is absent.
    ''' </summary>
    Private Shared Function Opened(Of T As Form)(Optional must As Boolean = True) As T
        Dim found As T = Application.OpenForms.OfType(Of T).FirstOrDefault(Function(f) f.Visible)
        If must Then Assert.NotNull(found)
        Return found
    End Function

    Private Shared Function Texts(list As ListView) As String()
        ' The item texts are sorted, so list checks do not depend on the order items were added.
        Return list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t).ToArray()
    End Function

    ' Expands the tree down to the node of the given path, the way the user opens the folders.
    Private Shared Function Reveal(nodes As TreeNodeCollection, target As String) As TreeNode
        ' Paths are compared with forward slashes, and each node's Tag without a trailing slash.
        target = target.Replace("\", "/")
        For Each node As TreeNode In nodes
            Dim tag As String = If(node.Tag, "").ToString().Replace("\", "/").TrimEnd("/"c)
            If tag = target Then Return node
            ' AndAlso binds before OrElse. The search goes into a node whose tag is a parent
            ' folder of the target, since tag & "/" keeps Downloads2 from matching Downloads, or
            ' into a node with an empty but present Tag. Each such node is expanded first, as a
            ' user opening the folder would.
            If tag <> "" AndAlso target.StartsWith(tag & "/") OrElse tag = "" AndAlso node.Tag IsNot Nothing Then
                node.Expand()
                Dim found As TreeNode = Reveal(node.Nodes, target)
                If found IsNot Nothing Then Return found
            End If
        Next
        Return Nothing
    End Function

    ' The firm's side of Secure Send: log in as the firm and upload one document for client 1001.
    Private Sub FirmUpload(name As String)
        ' Logs in with the firm account and keeps the returned token for the upload request.
        Dim token As String = New RASLibrary.Governance().login("firmuser", "firmpass", "firm").token
        Dim documents As New RASLibrary.Documents
        Dim local As String = Path.Combine(MakeFiles(Path.Combine(Work, "firm"), {Path.GetFileName(name)}), Path.GetFileName(name))
        ' Asks for an upload address for the name on behalf of client 1001, then uploads the local
        ' file made by MakeFiles to the first address returned.
        documents.upload(documents.SR_secureUploadUrls(token, {name}, "1001")(0).s3url, local)
    End Sub
End Class
