Imports System.Reflection

Public Class SecondaryTests
    Inherits ToolTest

    ''' <summary>
    ''' Writes bzremote.cfg as ID 1001, folder, filter and port 9000, and enters the password the
    ''' pushes use, so transfer buttons authenticate.
    ''' </summary>
    Private Function StartSecondary(Optional folder As String = Nothing, Optional filesToSend As String = "All") As mainFormRemote
        ' MakeFiles runs only when no folder is passed, so an explicit path that does not exist
        ' stays missing and load reports it.
        folder = If(folder, MakeFiles(Path.Combine(Work, "ras"), {}))
        Dim main As mainFormRemote = DirectCast(Start("secondary", "1001", folder, filesToSend, "9000"), mainFormRemote)
        main.password.Text = "alpha1"
        Return main
    End Function

    ' A missing RAS folder is reported; the sync control gets the ID and the QBWs-only filter.
    <Fact>
    Public Sub LoadReportsAMissingFolderAndSetsUpTheSyncControl()
        Ui.Run(Sub()
                   Dim main0 As mainFormRemote = StartSecondary(Path.Combine(Work, "missing"))
                   Assert.Contains("RAS Folder Does Not Exist", main0.statusBox.Text)
                   ' Disposed before the second start so only one mainFormRemote is open when
                   ' fields and buttons are looked up.
                   main0.Dispose()
                   Dim main As mainFormRemote = StartSecondary(filesToSend:="QBWs only")
                   Assert.DoesNotContain("RAS Folder Does Not Exist", main.statusBox.Text)
                   Dim sync As AxSyncClientLib.AxRAClient = Field(Of AxSyncClientLib.AxRAClient)(main, "AxRAClient1")
                   ' The configured ID becomes the control's Username, and "QBWs only" turns into
                   ' the "*.qbw" filter.
                   Assert.Equal({"1001", "*.qbw"}, {sync.Username, sync.FileFilters})
               End Sub)
    End Sub

    ' Retrieve takes the review data first (SendOnly), then the working data (ClientTo), then finds nothing.
    <Fact>
    Public Sub RetrieveTakesReviewDataThenWorkingDataThenNothing()
        Ui.Run(Sub()
                   ClientPush("SRD", "review.qbw", "review.tlg")
                   ClientPush("SWD", "work.qbw")
                   ' Both flags are raised together; which data is taken first is decided by the
                   ' tool, and the asserts show SendOnly goes first.
                   SetFlag("SendOnly", 1) : SetFlag("ClientTo", 1)
                   Dim main As mainFormRemote = StartSecondary()
                   Click(main, "btnRetrieve")
                   Assert.Equal({"review.qbw", "review.tlg"}, Names(ReviewDir))
                   Assert.Empty(Names(WorkDir))
                   ' The first Retrieve clears only SendOnly, takes only the review files, leaves
                   ' WorkDir empty and prompts for a second click.
                   Assert.Equal(0, Flag("SendOnly"))
                   Assert.Equal("Working Data available" & vbLf & "Please click Retrieve again", Shown())
                   ' ClientTo is still 1, so this click pulls the working data, keeps a copy in
                   ' backup\fromclient and swaps ClientTo for FirmFrom.
                   Click(main, "btnRetrieve")
                   Assert.Equal({"work.qbw"}, Names(WorkDir))
                   Assert.Equal({"work.qbw"}, Names(BackupDir & "\fromclient"))
                   Assert.Equal({1, 0}, {Flag("FirmFrom"), Flag("ClientTo")})
                   Assert.Contains(Message9, main.statusBox.Text)
                   ' With both flags now 0, a third Retrieve finds nothing and reports Message7.
                   Click(main, "btnRetrieve")
                   Assert.Contains(Message7, main.statusBox.Text)
                   main.password.Text = ""
                   Click(main, "btnRetrieve")
                   ' An empty password is reported in a message box, not in the status box.
                   Assert.Equal("Please enter a password", Shown())
               End Sub)
    End Sub

    ' Send needs FirmFrom=1, pushes FSTC, moves the work folder to backup\toclient and swaps the flags; then nothing is left.
    ' An empty file's progress (0 of 0 bytes) leaves the bar as it is.
    <Fact>
    Public Sub SendPushesTheWorkFolderAndMovesItToTheBackup()
        Ui.Run(Sub()
                   Dim main As mainFormRemote = StartSecondary()
                   MakeFiles(WorkDir, {"books.qbw", "books.tlg"})
                   ' FirmFrom is still 0 here, so Send reports Message7 and leaves the work files
                   ' in place.
                   Click(main, "btnSend")
                   Assert.Contains(Message7, main.statusBox.Text)
                   Assert.Equal({"books.qbw", "books.tlg"}, Names(WorkDir))
                   SetFlag("FirmFrom", 1)
                   Click(main, "btnSend")
                   Assert.Equal({"books.qbw", "books.tlg"}, Names(Path.Combine(Storage, "sync", "1001", "toclient")))
                   Assert.Empty(Names(WorkDir))
                   Assert.Equal({"books.qbw", "books.tlg"}, Names(BackupDir & "\toclient"))
                   Assert.Equal({1, 0}, {Flag("FirmTo"), Flag("FirmFrom")})
                   Assert.Contains(Message9, main.statusBox.Text)
                   ' At this point FirmFrom is 0, FirmTo is 1 and WorkDir is empty; Send reports
                   ' Message8, not the earlier Message7.
                   Click(main, "btnSend")
                   Assert.Contains(Message8, main.statusBox.Text)
                   ' The progress handler is private, so it is called through reflection with no
                   ' sender.
                   Dim progress As MethodInfo = main.GetType().GetMethod("AxRAClient1_Progress", BindingFlags.Instance Or BindingFlags.NonPublic)
                   ' The event names a file but carries no byte counts, so the progress is 0 of 0
                   ' and ProgressBar2 must stay at its 0.
                   progress.Invoke(main, {Nothing, New AxSyncClientLib._IRAClientEvents_ProgressEvent With {.state = SyncClientLib.State.stateSendingCopy, .filename = "empty.qbw"}})
                   Assert.Equal(0, main.ProgressBar2.Value)
               End Sub)
    End Sub

    ' Open Data warns, then lists the working or the review folder's files.
    <Fact>
    Public Sub OpenDataListsTheWorkingAndReviewFiles()
        Ui.Run(Sub()
                   Dim main As mainFormRemote = StartSecondary()
                   MakeFiles(WorkDir, {"work.qbw"})
                   MakeFiles(ReviewDir, {"review.qbw", "review.tlg"})
                   ' The warning box stays open while the file list form opens; Listed then finds
                   ' that form by its type.
                   Click(main, "Working")
                   Assert.Equal("Do not update files from a previous version", Shown())
                   Assert.Equal({"work.qbw"}, Listed(Of openfileTransferDir)())
                   Click(main, "Review")
                   Assert.Equal("These files are only for Review" & vbLf & "Do not make any changes", Shown())
                   Assert.Equal({"review.qbw", "review.tlg"}, Listed(Of openfileReviewDir)())
               End Sub)
    End Sub

    ''' <summary>
    ''' Reads lstFiles from the single open form of type T; Single() throws when none or more than
    ''' one is open.
    ''' </summary>
    Private Function Listed(Of T As FileOpener)() As String()
        Dim opener As T = Application.OpenForms.OfType(Of T)().Single()
        Return Field(Of ListBox)(opener, "lstFiles").Items.Cast(Of String)().ToArray()
    End Function

    ' Utilities launch Task Manager, NV and Splashtop clients, send the log, show the version and reconfigure.
    <Fact>
    Public Sub UtilitiesLaunchProgramsSendTheLogShowTheVersionAndReconfigure()
        Ui.Run(Sub()
                   Dim main As mainFormRemote = StartSecondary()
                   Click(main, "TaskMgr")
                   ' Launched waits up to 15 seconds for the name to appear in launched.log and
                   ' returns the whole log, so Contains checks against every launch so far.
                   Assert.Contains("taskmgr.exe", Launched("taskmgr.exe"))
                   Click(main, "NV_Client")
                   Assert.Contains("nvClient.exe", Launched("nvClient.exe"))
                   Click(main, "Splash_Client")
                   ' The pattern accepts the ID with or without single quotes around it.
                   Assert.Matches("SplashtopSOS.exe /s /i note='?1001'?", Launched("SplashtopSOS.exe"))
                   Click(main, "btnRetrieve")
                   ' Send_Log follows a Retrieve click, and the test then expects RemoteTool.log
                   ' under logs\1001 in storage.
                   Click(main, "Send_Log")
                   Assert.Equal("Logs have been sent", Shown())
                   Assert.True(File.Exists(Path.Combine(Storage, "logs", "1001", "RemoteTool.log")))
                   Click(main, "Tool_Version")
                   Assert.Equal("Build: " & BuildDate & vbLf & "Compile Date: " & CompileDate, Shown())
                   Click(main, "Reconfigure")
                   ' Reconfigure opens frmSetupRemote with the current ID already filled in.
                   Assert.Equal("1001", Application.OpenForms.OfType(Of frmSetupRemote)().Single().user.Text)
               End Sub)
    End Sub

    ' The port tests report that the hosts cannot be reached here.
    <Fact>
    Public Sub PortTestsReportTheHostsCanNotBeReached()
        Ui.Run(Sub()
                   Dim main As mainFormRemote = StartSecondary()
                   Click(main, "Test_Transfer_Port")
                   Assert.Equal("Tool CAN NOT reach Transfer port", Shown())
                   Click(main, "Test_NV_Port")
                   Assert.Equal("Tool CAN NOT reach Netviewer port", Shown())
                   Click(main, "Test_Hosting_Port")
                   Assert.Equal("Tool CAN NOT reach Hosting port", Shown())
               End Sub)
    End Sub

    ' The working pull compares against backup\fromclient only when it holds a strictly newer file than the review folder.
    <Fact>
    Public Sub ChooseSyncFolderPrefersAStrictlyNewerFromClientBackup()
        Ui.Run(Sub()
                   Dim main As mainFormRemote = StartSecondary()
                   ' Each call runs the private ChooseSyncFolder again, so every check sees the
                   ' folders as they are at that moment.
                   Dim choose As Func(Of Object) = Function() main.GetType().GetMethod("ChooseSyncFolder", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(main, Nothing)
                   ' Writes books.qbw in the folder, replacing any earlier copy, and dates it noon
                   ' of the given number of days ago.
                   Dim aged As Action(Of String, Integer) = Sub(folder, days) File.SetLastWriteTime(MakeFiles(folder, {"books.qbw"}) & "\books.qbw", Date.Today.AddDays(-days).AddHours(12))
                   ' With no backup\fromclient file, the review folder wins; a chosen fromclient
                   ' path ends in "\" and ReviewDir does not, so the strings must match exactly.
                   Assert.Equal(ReviewDir, choose())
                   aged(BackupDir & "\fromclient", 999)
                   ' Review is still empty, so even a 999-day-old fromclient file is chosen.
                   Assert.Equal(BackupDir & "\fromclient\", choose())
                   aged(ReviewDir, 5)
                   aged(BackupDir & "\fromclient", 2)
                   ' Fromclient 2 days old against review 5 days old: fromclient is newer and
                   ' wins.
                   Assert.Equal(BackupDir & "\fromclient\", choose())
                   aged(BackupDir & "\fromclient", 5)
                   ' Both are 5 days old; equal times do not count as newer, so review wins. At 7
                   ' days old, fromclient is older and review wins again.
                   Assert.Equal(ReviewDir, choose())
                   aged(BackupDir & "\fromclient", 7)
                   Assert.Equal(ReviewDir, choose())
               End Sub)
    End Sub

    ' A wrong password is reported and leaves the data and the flags waiting.
    <Fact>
    Public Sub RetrieveWithAWrongPasswordReportsItAndKeepsTheFlags()
        Ui.Run(Sub()
                   ClientPush("SWD", "work.qbw")
                   SetFlag("ClientTo", 1)
                   Dim main As mainFormRemote = StartSecondary()
                   ' The pushed files and ClientTo=1 are waiting; only the password differs from a
                   ' normal retrieve.
                   main.password.Text = "wrong"
                   Click(main, "btnRetrieve")
                   Assert.Contains(Message3, main.statusBox.Text)
                   Assert.Empty(Names(WorkDir))
                   ' The failed login reports Message3, moves nothing and leaves ClientTo=1 and
                   ' FirmFrom=0 as set.
                   Assert.Equal({1, 0}, {Flag("ClientTo"), Flag("FirmFrom")})
               End Sub)
    End Sub

    ' While a transfer runs, Retrieve, Send, Send Log and Reconfigure are refused; while Send Log runs, Retrieve is.
    <Fact>
    Public Sub ButtonsAndReconfigureAreRefusedWhileATransferRuns()
        Ui.Run(Sub()
                   SetFlag("ClientTo", 1)
                   Dim main As mainFormRemote = StartSecondary()
                   ' NoClick=1 marks a transfer as running; the buttons refuse before doing
                   ' anything, so ClientTo stays 1.
                   NoClick = 1
                   Click(main, "btnRetrieve")
                   Assert.Equal("You can not use this button" & vbLf & "while a transfer is in progress", Shown())
                   Assert.Equal(1, Flag("ClientTo"))
                   ' The Retrieve box is closed so that Shown finds the next box the tool opens.
                   Application.OpenForms.OfType(Of MyMessageBox)().Single().Close()
                   Click(main, "btnSend")
                   Assert.Equal("You can not use this button" & vbLf & "while a transfer is in progress", Shown())
                   Click(main, "Send_Log")
                   Assert.Equal("You can not use this utility" & vbLf & "while a transfer is in progress", Shown())
                   Click(main, "Reconfigure")
                   Assert.Equal("You can not use this utility" & vbLf & "while a transfer is in progress", Shown())
                   ' A refused Reconfigure must not open the setup form.
                   Assert.Empty(Application.OpenForms.OfType(Of frmSetupRemote)())
                   NoClick = 0
                   ' A log is written so that Send_Log has a file and actually runs.
                   File.WriteAllText(Path.Combine(AppDir, "RemoteTool.log"), "log")
                   ' BeginInvoke only queues the Retrieve click; it runs when Send_Log pumps
                   ' messages while it works, so it arrives mid-transfer, is refused, and ClientTo
                   ' stays 1.
                   main.BeginInvoke(New Action(Sub() Click(main, "btnRetrieve")))
                   Click(main, "Send_Log")
                   Assert.Equal(1, Flag("ClientTo"))
               End Sub)
    End Sub
End Class
