''' <summary>
''' Drives the client tool's main form through its support, utility and file-moving actions inside
''' Ui.Run, then checks what the user would see. That means the files in the transfer, backup,
''' archive and storage folders, the command lines recorded by launched programs, and the text of
''' the message box that was shown. Each test starts the form with StartClient on a list of file
''' names, clicks named controls, and asserts on folders and on Shown(). Setting NoClick to 1 makes
''' the form refuse actions as if a transfer were running, and the tests here that set it put it
''' back to 0 at the end. The storage folder Storage plays the servers' side, laid out the way the
''' sync control writes it.
''' </summary>
Public Class ClientToolTests
    Inherits ToolTest

    ''' <summary>
    ''' Shown() is compared exactly, so the expected text must break its two lines with vbLf alone,
    ''' not vbCrLf.
    ''' </summary>
    Private Const Refused As String = "You can not use this utility" & vbLf & "while a transfer is in progress"

    ''' <summary>
    ''' Returns the first open form of type T, visible or not, or Nothing. Unlike the helper in
    ''' ClientTransferTests, it does not fail the test when no such form is open.
    ''' </summary>
    Private Shared Function Opened(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T).FirstOrDefault()
    End Function

    ''' <summary>
    ''' IndexOf gives -1 for a name that is not listed, and SetSelected then throws
    ''' ArgumentOutOfRangeException, so a wrong name fails the test right here.
    ''' </summary>
    Private Shared Sub Choose(list As ListBox, name As String)
        list.SetSelected(list.Items.IndexOf(name), True)
    End Sub

    ' Send Diagnostics stores ClientTool.log, sender.log and senddiags.txt for the support team.
    <Fact>
    Public Sub SendDiagnosticsStoresTheLogsAndTheReport()
        Ui.Run(Sub()
                   ' StartClient takes the names of the files it places in the transfer folder
                   ' gDirectory, as the later Names(gDirectory) checks show.
                   Dim client As mainFormClient = StartClient({"books.qbw"})
                   ' Both logs are written to AppDir before the click, so the diagnostics send has
                   ' content to copy; sender.log's text is compared after the upload.
                   File.WriteAllText(Path.Combine(AppDir, "ClientTool.log"), "tool log")
                   File.WriteAllText(Path.Combine(AppDir, "sender.log"), "sender log")
                   Click(client, "btnSupportDiagsLogs")
                   ' The sync control's SendFile stores each file under Storage/logs/<Username>,
                   ' so 1001 is the ID the form logs in with.
                   Dim logs As String = Path.Combine(Storage, "logs", "1001")
                   Assert.Equal({"ClientTool.log", "senddiags.txt", "sender.log"}, Names(logs))
                   Assert.Equal("sender log", File.ReadAllText(Path.Combine(logs, "sender.log")))
                   Assert.Contains("Transfer Folder: " & gDirectory, File.ReadAllText(Path.Combine(logs, "senddiags.txt")))
                   ' The report reaches storage but must not stay in AppDir once it has been sent.
                   Assert.False(File.Exists(Path.Combine(AppDir, "senddiags.txt")))
                   Assert.Equal("Diags and logs have been sent", Shown())
               End Sub)
    End Sub

    ' Each port test reports FAILED when its host cannot be reached.
    <Fact>
    Public Sub PortTestsReportFailedWithoutNetwork()
        ' The test relies on none of the service hosts being reachable from where it runs, so
        ' every port check takes its failure branch.
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({})
                   Click(client, "btnSupportTransferPort")
                   Assert.Equal("Connectivity to Transfer service FAILED contact support", Shown())
                   Click(client, "btnSupportHostingPort")
                   Assert.Equal("Connectivity to Hosting service FAILED contact support", Shown())
                   Click(client, "btnSupportSecureSendPort")
                   Assert.Equal("Connectivity to Secure Send service FAILED contact support", Shown())
               End Sub)
    End Sub

    ' Desktop sharing starts its programs with the Client ID; the web pages go to their addresses (as far as mono shows).
    <Fact>
    Public Sub DesktopSharingStartsItsProgramsAndWebPagesTheirAddresses()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({})
                   Click(client, "btnDesktopSplashtop")
                   ' Launched returns the command line the launched program recorded. The pattern
                   ' accepts the note argument with or without quotes and a line ending of either
                   ' \n or \r\n.
                   Assert.Matches("SplashtopSOS.exe /s /i note='?1001'?\r?\n", Launched("SplashtopSOS.exe"))
                   Click(client, "btnDesktopNetviewer")
                   Assert.Contains("nvClient.exe /eist:clientid:1001", Launched("nvClient.exe"))
                   Click(client, "btnInstallSplashPrinter")
                   Assert.Contains("STPrinter.exe", Launched("STPrinter.exe"))
                   ' Starting the three programs shows no message box, so Shown() is empty.
                   Assert.Equal("", Shown())
                   ' Each pair is a button name and the address that button opens.
                   For Each page As String() In {({"btnSupportSpeedTest", "https://www.speedtest.net"}), ({"btnSupportTicket", "https://clients.selrinix.example/ClientsAndFirms/Clients/OpenTicket/1001"}),
                                                 ({"Login", "https://clients.portal.example/ClientsAndFirms/Clients/LoginPage/1001"}), ({"UpdateToolStripMenuItem", "https://clients.portal.example/ClientsAndFirms/Clients/UpdateTool/1001"})}
                       ' Any box left by the previous page is disposed first, so Shown() reports
                       ' only this click.
                       Opened(Of MyMessageBox)()?.Dispose()
                       Click(client, page(0))
                       ' Opening a web page may succeed silently or report that it could not start
                       ' the address, and both outcomes are accepted.
                       Assert.Contains(Shown(), {"", "Could not start " & page(1)})
                   Next
               End Sub)
    End Sub

    ' Reconfigure and the Files menu are refused while a transfer runs.
    <Fact>
    Public Sub UtilitiesAreRefusedWhileATransferRuns()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw"})
                   ' With NoClick = 1 every listed item must refuse with the same utility message.
                   ' Each refusal box is disposed, so the next Shown() reads a new one.
                   NoClick = 1
                   For Each item As String In {"btnReconfigure", "ReconfigureToolStripMenuItem", "SelectToolStripMenuItem", "Archive", "Storage_to_Archive", "RestoreFromBackup"}
                       Click(client, item)
                       Assert.Equal(Refused, Shown())
                       Opened(Of MyMessageBox).Dispose()
                   Next
                   ' Only the main form is still open, so none of the items opened its dialog
                   ' despite the refusal.
                   Assert.Equal(1, Application.OpenForms.Count)
                   NoClick = 0
               End Sub)
    End Sub

    ' Reconfigure (button and menu) opens the client setup filled from the config file.
    <Fact>
    Public Sub ReconfigureOpensTheSetupFilledFromTheConfig()
        Ui.Run(Sub()
                   ' The second argument is the files-to-send setting written to the config. The
                   ' setup form must show it selected, along with user 1001, the transfer folder
                   ' and port 9000.
                   Dim client As mainFormClient = StartClient({}, "QBWs only")
                   For Each item As String In {"btnReconfigure", "ReconfigureToolStripMenuItem"}
                       Click(client, item)
                       Dim setup As frmSetupClient = Opened(Of frmSetupClient)()
                       Assert.Equal("1001", setup.user.Text)
                       Assert.Equal(gDirectory, setup.directory.Text)
                       Assert.Equal("QBWs only", setup.ListFilesToSend.SelectedItem)
                       Assert.Equal("9000", setup.ListPort.SelectedItem)
                       ' The form is closed so that the menu item's turn finds its own new setup
                       ' form, because a closed form leaves Application.OpenForms.
                       setup.Close()
                   Next
               End Sub)
    End Sub

    ' Select copies the listed files into the transfer folder; Search finds a file in a subfolder.
    <Fact>
    Public Sub SelectCopiesFilesInAndSearchFindsThemInSubfolders()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"books.qbw"})
                   ' MakeFiles creates the folder with the named files and returns the folder's
                   ' path.
                   Dim outside As String = MakeFiles(Path.Combine(Work, "elsewhere"), {"ledger.xlsx"})
                   Click(client, "SelectToolStripMenuItem")
                   Dim chooser As selectFiles = Opened(Of selectFiles)()
                   ' The list is filled directly instead of through a file dialog; btnCopy copies
                   ' each listed path into gDirectory.
                   chooser.lstFiles.Items.Add(Path.Combine(outside, "ledger.xlsx"))
                   Click(chooser, "btnCopy")
                   Assert.Equal({"books.qbw", "ledger.xlsx"}, Names(gDirectory))
                   ' Payroll.PDF lies two folders deep and in upper case, so the search must go
                   ' into subfolders and ignore case to match "payroll".
                   MakeFiles(Path.Combine(gDirectory, "2023", "q4"), {"Payroll.PDF"})
                   Click(client, "SearchToolStripMenuItem")
                   Dim search As searchFiles = Opened(Of searchFiles)()
                   search.txtSearch.Text = "payroll"
                   Click(search, "btnSearch")
                   ' Backslashes are changed to slashes, so the expected path matches whichever
                   ' separator the result uses.
                   Assert.Equal({gDirectory & "/2023/q4/Payroll.PDF"}, search.lstResults.Items.Cast(Of String).Select(Function(f) f.Replace("\", "/")).ToArray())
               End Sub)
    End Sub

    ' Archive and Storage to Archive move the chosen files; Backup restores a copy and Archive All empties the backup.
    <Fact>
    Public Sub ArchiveStorageAndBackupMoveTheChosenFiles()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({"old.qbw", "books.qbw"})
                   ' The setup is: two files in the transfer folder, one in storage, and two in
                   ' the backup.
                   MakeFiles(StorageDir, {"stored.pdf"})
                   MakeFiles(BackupDir, {"saved.qbw", "saved.tlg"})
                   ' The backup files are made read-only, so the later check can prove that a
                   ' restored copy comes back writable.
                   MarkReadOnly(BackupDir)
                   Click(client, "Archive")
                   Dim archiver As moveArchive = Opened(Of moveArchive)()
                   Choose(archiver.lstFrom, "old.qbw")
                   ' Move To moves rather than copies, so old.qbw must leave gDirectory.
                   Click(archiver, "btnMoveTo")
                   Assert.Equal({"books.qbw"}, Names(gDirectory))
                   Click(client, "Storage_to_Archive")
                   Dim storer As moveStorageToArchive = Opened(Of moveStorageToArchive)()
                   Choose(storer.lstFrom, "stored.pdf")
                   Click(storer, "btnMoveTo")
                   Assert.Equal({"old.qbw", "stored.pdf"}, Names(ArchiveDir))
                   ' Storage to Archive also moves, leaving storage empty.
                   Assert.Empty(Names(StorageDir))
                   Click(client, "RestoreFromBackup")
                   Dim backup As moveBackup = Opened(Of moveBackup)()
                   Choose(backup.lstFrom, "saved.qbw")
                   Click(backup, "btnMoveTo")
                   ' Restore copies rather than moves: saved.qbw appears in gDirectory but stays
                   ' in the backup, which is why Archive All still finds it below.
                   Assert.Equal({"books.qbw", "saved.qbw"}, Names(gDirectory))
                   Assert.False(File.GetAttributes(Path.Combine(gDirectory, "saved.qbw")).HasFlag(FileAttributes.ReadOnly))
                   ' Archive All moves both read-only backup files, so the archive ends with
                   ' old.qbw, saved.qbw, saved.tlg and stored.pdf.
                   Click(backup, "btnArchiveAll")
                   Assert.Empty(Names(BackupDir))
                   Assert.Equal({"old.qbw", "saved.qbw", "saved.tlg", "stored.pdf"}, Names(ArchiveDir))
               End Sub)
    End Sub

    ' Task Manager and Fix File Permissions start their programs, Delete TLGs removes *.tlg, Tool Version shows the build.
    <Fact>
    Public Sub UtilitiesMenuRunsItsTools()
        Ui.Run(Sub()
                   ' Two .tlg files sit beside one .qbw, so Delete TLGs must remove every *.tlg
                   ' and keep books.qbw.
                   Dim client As mainFormClient = StartClient({"books.qbw", "books.tlg", "2019.tlg"})
                   Click(client, "TaskMgr")
                   Assert.Contains("taskmgr.exe", Launched("taskmgr.exe"))
                   Click(client, "Fix_File_Permissions")
                   ' icacls grants everyone full control (the F right) on every file in the
                   ' transfer folder.
                   Assert.Contains("icacls.exe " & gDirectory & "\*.* /grant everyone:F", Launched("icacls.exe"))
                   Assert.Equal("File Permissions Set", Shown())
                   Click(client, "DeleteTLGsToolStripMenuItem")
                   Assert.Equal({"books.qbw"}, Names(gDirectory))
                   Assert.Equal("TLGs Deleted", Shown())
                   Click(client, "Tool_Version")
                   ' The version message puts the build date and the compile date on two lines
                   ' joined by vbLf.
                   Assert.Equal("Build: " & BuildDate & vbLf & "Compile Date: " & CompileDate, Shown())
               End Sub)
    End Sub

    ' A double-click on the status box shows every message, also those cleared from the box.
    <Fact>
    Public Sub StatusBoxDoubleClickShowsEveryMessage()
        Ui.Run(Sub()
                   ' Start is used instead of StartClient so the transfer folder can be a path
                   ' that does not exist.
                   Dim client As mainFormClient = DirectCast(Start("client", "1001", Path.Combine(Work, "missing"), "All", "9000"), mainFormClient)
                   ' The status box no longer shows Message10 at this point, yet the full history
                   ' below still begins with it.
                   Assert.DoesNotContain(Message10, client.statusBox.Text)
                   client.password.Text = "alpha1"
                   Click(client, "btnTransferRetrieve")
                   ' The third argument names the handler to raise in place of a plain click.
                   Click(client, "statusBox", "OnDoubleClick")
                   Dim all As ShowAllStatusBox = Opened(Of ShowAllStatusBox)()
                   Assert.True(all.Visible)
                   ' The history keeps every message in order with vbCrLf after each: the
                   ' Message10 already cleared from the box, then Message1 and Message10 from the
                   ' retrieve.
                   Assert.Equal(Message10 & vbCrLf & Message1 & vbCrLf & Message10 & vbCrLf, all.statusBox.Text)
               End Sub)
    End Sub

    ' Closing during a transfer asks with ExitContinue; Continue keeps the tool open.
    <Fact>
    Public Sub ClosingDuringATransferAsksAndContinueKeepsTheWindow()
        Ui.Run(Sub()
                   Dim client As mainFormClient = StartClient({})
                   NoClick = 1
                   ' With NoClick = 1 the close counts as happening during a transfer, so the form
                   ' asks through ExitContinue instead of closing.
                   client.Close()
                   Dim ask As ExitContinue = Opened(Of ExitContinue)()
                   Assert.NotNull(ask)
                   Click(ask, "btnContinue")
                   Assert.Null(Opened(Of ExitContinue)())
                   ' Continue cancels the close: the form stays visible and is not disposed.
                   Assert.True(client.Visible AndAlso Not client.IsDisposed)
                   NoClick = 0
               End Sub)
    End Sub

    ' Primary variant: bzmainremote.cfg hides the Secure Send controls the client tool shows.
    <Fact>
    Public Sub PrimaryToolHidesSecureSend()
        Ui.Run(Sub()
                   For Each tool As String In {"client", "primary"}
                       ' The tool argument picks the variant's config, and each variant gets a new
                       ' main form.
                       Dim main As mainFormClient = StartClient({}, tool:=tool)
                       main.tabGlobalLORVIROControl.SelectedTab = main.tabGlobalSecureSend
                       ' A control on an unselected tab reads as not visible, so the Secure Send
                       ' tab is selected and DoEvents lets the switch finish before Visible is
                       ' read.
                       Application.DoEvents()
                       For Each name As String In {"groupBoxSS1", "groupBoxSS2", "btnSelect", "btnFavFolders"}
                           ' Field reads a control of the form by its field name; each control
                           ' must be visible exactly when the tool is the client one.
                           Assert.Equal(tool = "client", Field(Of Control)(main, name).Visible)
                       Next
                       Assert.Equal(tool = "primary", main.Text = "RAS Primary Tool")
                       ' The form is disposed so that the next variant's form is the only main
                       ' form left open.
                       main.Dispose()
                   Next
               End Sub)
    End Sub
End Class
