Imports System.IO
Imports System.Text.RegularExpressions
Imports AxSyncClientLib
Imports TransferTool.SSModule

Partial Friend Class mainFormFirm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Read as the client ID and password by the three transfer buttons, which clear both boxes
    ''' after the transfer method returns.
    ''' </summary>
    Public WithEvents username As TextBox
    Public WithEvents password As TextBox
    ''' <summary>
    ''' Shows the current file's progress as a percentage from 0 to 100, set by the Progress handler
    ''' while sending or receiving.
    ''' </summary>
    Public WithEvents FileProgressBar As ProgressBar

    ''' <summary>
    ''' Builds a diagnostics report in the tool folder and sends it through AxRAClient1. It then
    ''' waits until the Progress handler clears rsyncProcessing on stComplete, and deletes the local
    ''' copy. Every exception is swallowed. If SendFile or the wait throws, the report file stays on
    ''' disk and the caller gets no signal.
    ''' </summary>
    Private Sub PutFirmInfoTxt(ByRef TextName As String)
        Try
            Dim strFileName As String = My.Application.Info.DirectoryPath + "\" + TextName
            ' CreateText overwrites any earlier report with the same name, so each call starts
            ' from an empty file.
            Using writeInfo As StreamWriter = File.CreateText(strFileName)
                ' DiagsHeader is rebuilt here so the date and time lines reflect this report, not
                ' an earlier one.
                MakeDiagsHeader()
                For Each m As String In DiagsHeader
                    writeInfo.WriteLine(m)
                Next
                writeInfo.WriteLine("")
                writeInfo.WriteLine("Backup Folder: " + gBackupDirectory + "\" + gUser)
                writeInfo.WriteLine("Review Folder: " + gReviewDirectory + "\" + gUser)
                writeInfo.WriteLine("Work Folder: " + gDirectory + "\" + gUser)
                writeInfo.WriteLine("Tool Folder: " + My.Application.Info.DirectoryPath)
                writeInfo.WriteLine("Port: " + gPortNumber)
                writeInfo.WriteLine()
                writeInfo.WriteLine("Available space on Transfer Folder Drive: " + GetAvailableDriveSpace(gDirectory))
                writeInfo.WriteLine("Available space on Tool Folder Drive: " + GetAvailableDriveSpace(My.Application.Info.DirectoryPath))
                writeInfo.WriteLine()
                ' PutFolderInfo writes nothing for a folder that does not exist, so only existing
                ' folders appear in the report.
                PutFolderInfo(gDirectory + "\" + gUser, "Working Folder", writeInfo)
                PutFolderInfo(gReviewDirectory + "\" + gUser, "Review Folder", writeInfo)
                PutFolderInfo(gBackupDirectory + "\" + gUser + "\fromclient", "FromClient Backup Folder", writeInfo)
                PutFolderInfo(gBackupDirectory + "\" + gUser + "\toclient", "ToClient Backup Folder", writeInfo)
                PutFolderInfo(gBackupDirectory + "\" + gUser + "\fromoffice", "FromOffice Backup Folder", writeInfo)
                PutFolderInfo(gBackupDirectory + "\" + gUser + "\tooffice", "ToOffice Backup Folder", writeInfo)
            End Using
            ' The Using block has already closed and flushed the file, so the control sends the
            ' complete report.
            AxRAClient1.SendFile(My.Application.Info.DirectoryPath + "\" + TextName)
            rsyncProcessing = True
            ' Only stComplete in the Progress handler sets rsyncProcessing to False. An stError
            ' alone does not end this wait. DoEvents lets that event reach the handler on this UI
            ' thread.
            While rsyncProcessing
                Application.DoEvents()
            End While
            File.Delete(My.Application.Info.DirectoryPath + "\" + TextName)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Turns each sync-control event into a log line, progress bar updates and shared flags.
    ''' FirmFROM, FirmTO, FirmTO2, ReceiveFiles and PutFirmInfoTxt read rsyncError,
    ''' BadPasswordOrLogin, TransferDisconnected, VerifyClosed and rsyncProcessing after their wait
    ''' loops to decide what to report.
    ''' </summary>
    Private Sub AxRAClient1_Progress(sender As Object, e As _IRAClientEvents_ProgressEvent) Handles AxRAClient1.Progress
        Dim state As String
        Select Case e.state
            Case SyncClientLib.State.stComplete
                state = "Complete"
            Case SyncClientLib.State.stError
                state = "Error"
            Case SyncClientLib.State.stGenerating
                state = "Generating"
            Case SyncClientLib.State.stReceiving
                state = "Receiving"
            Case SyncClientLib.State.stSendingCopy
                state = "SendingCopy"
            Case SyncClientLib.State.stSendingUpdates
                state = "SendingUpdates"
            Case SyncClientLib.State.stStart
                state = "Start"
            Case SyncClientLib.State.stUpdatesSent
                state = "UpdatesSent"
            Case SyncClientLib.State.stWarning
                state = "Warning"
            Case Else
                ' Values not listed above still get a readable label, so they show up in the log.
                state = "Unknown state: " & e.state.ToString()
        End Select
        ' SendingCopy events are left out of the file log only. The progress bar branch below
        ' still handles them.
        If state = "SendingCopy" Then
            ' no logging, just users screen
        Else
            WriteFileLog(DateTime.Now.ToString + " (" + state + ") File: " + e.filename + " Message: " + e.progressMessage + " Bytes: " + e.bytesTransferred.ToString())
        End If
        ' Marks the end of one transfer's block in FirmTool.log.
        If e.state = SyncClientLib.State.stComplete Then
            WriteFileLog("--------------- END ---------------")
            WriteFileLog("")
        End If
        ' stStart needs no UI change. The empty branch keeps it out of the later ElseIf cases.
        If e.state = SyncClientLib.State.stStart Then
        ElseIf e.state = SyncClientLib.State.stGenerating Then
            ' first
            If e.totalBytes > 0 Then
                ' At this stage totalBytes carries the file count, as the message below shows.
                ' Each stUpdatesSent then adds one, so a count of 5 fills the bar after five
                ' finished files.
                TotalProgressBar.Maximum = e.totalBytes
                bWroteFile = False
            End If
            AddMessage("Total number of files = " & e.totalBytes)
            AddMessage(Message2)

        ElseIf e.state = SyncClientLib.State.stSendingCopy Then
            ' The guard avoids dividing by zero. For example, 250 of 1000 bytes gives 0.25 * 100 =
            ' 25 percent.
            If e.totalBytes > 0 Then Me.FileProgressBar.Value = CInt(e.bytesTransferred / e.totalBytes * 100)
            If bWroteFile = False Then
                bWroteFile = True
            End If
        ElseIf e.state = SyncClientLib.State.stUpdatesSent Then
            ' One step for each file whose updates have been sent.
            Me.TotalProgressBar.Value = Me.TotalProgressBar.Value + 1
            Me.FileProgressBar.Value = 100
            bWroteFile = False
            ' A file that gets through clears the three failure flags. The transfer methods read
            ' them after the wait loop to pick a message.
            BadPasswordOrLogin = 0
            TransferDisconnected = 0
            VerifyClosed = 0
        ElseIf e.state = SyncClientLib.State.stReceiving Then
            If e.totalBytes > 0 Then Me.FileProgressBar.Value = CInt(e.bytesTransferred / e.totalBytes * 100)
            If bWroteFile = False Then
                bWroteFile = True
            End If
        ElseIf e.state = SyncClientLib.State.stError Then
            ' Set on any error event. The transfer methods reset it to False before starting and
            ' check it once their wait loop ends.
            rsyncError = True
            ' This is an exact text match, while the checks below use InStr, which returns 0 when
            ' the text is not found.
            If e.progressMessage = "The Username and/or Password is invalid." Then
                BadPasswordOrLogin = 1
            End If
            ' Or evaluates all three InStr calls. A match on any of them marks the transfer as
            ' disconnected.
            If InStr(e.progressMessage, "Connect method failed") > 0 Or InStr(e.progressMessage, "The connection has been dropped") > 0 Or InStr(e.progressMessage, "The socket is not connected") > 0 Then
                TransferDisconnected = 1
            End If
            If InStr(e.progressMessage, "Error receiving file checksums. The virtual circuit was reset") > 0 Then
                TransferDisconnected = 1
            End If
            If InStr(e.progressMessage, "Unable to open file for checksum creation") > 0 Then
                ' These two messages mark files that could not be opened. When the transfer
                ' methods choose a message, this flag beats the other two.
                VerifyClosed = 1
            End If
            If InStr(e.progressMessage, "Error opening file for reading") > 0 Then
                VerifyClosed = 1
            End If
        ElseIf e.state = SyncClientLib.State.stComplete Then
            Me.TotalProgressBar.Value = 0
            Me.FileProgressBar.Value = 0
            ' Releases every wait loop that set rsyncProcessing to True, whether the transfer
            ' succeeded or raised errors earlier.
            rsyncProcessing = False
        End If
    End Sub

    ''' <summary>
    ''' Appends one timestamped line to FirmTool.log in the tool folder. It opens and closes the
    ''' file on each call, so the log is current even if the program stops. Any error is swallowed
    ''' and that line is lost.
    ''' </summary>
    Private Sub WriteFileLog(ByRef msg As String)
        Try
            FileOpen(1, My.Application.Info.DirectoryPath + "\FirmTool.log", OpenMode.Append)
            PrintLine(1, Now() + " " + msg)
            FileClose(1)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' MakeFolder runs first so RunThis is given a folder that exists.
    ''' </summary>
    Private Sub btnExplorer_Click(sender As Object, e As EventArgs)
        MakeFolder(RASFolder + "\documents\")
        RunThis(RASFolder + "\documents\")
    End Sub

    'fetch user data and populate drop down with "clientuploads"
    Private Sub SS_Login()
        ' A failed login throws into the empty Catch. SS_LoggedIn and the client list then keep
        ' their previous values.
        Try
            Dim objGovernance As New RASLibrary.Governance()
            ' strToken is the value that RefreshClients, ReceiveFiles and the Documents calls pass
            ' to the server.
            objLogin = objGovernance.login(_strUsername, _strPassword, "firm")
            strToken = objLogin.token

            SS_LoggedIn = True

            cboClients.Items.Clear()
            ' Item 0 is always a placeholder, so real clients start at index 1. btnDownload_Click
            ' relies on this.
            If (objLogin.client_uploads.Count = 0) Then
                cboClients.Items.Add("No Pending Clients")
            Else
                cboClients.Items.Add("Select a Pending Client ...")
                For Each client In objLogin.client_uploads
                    cboClients.Items.Add(client.ras_name + " - " + client.org_name)
                Next
            End If
            ' Selecting the placeholder means nothing can be downloaded until the user picks a
            ' client.
            cboClients.SelectedIndex = 0

            ' required for file download
            strDownloadFolder = RASFolder + "\documents"
            ' update client list now that we are logged in
            FillSRClientList()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the pending-client list with the same layout as SS_Login, using the stored token.
    ''' The cursor reset sits after the Try, so it runs even when the call fails.
    ''' </summary>
    Private Sub RefreshClients()
        Try
            ' inform the user
            Cursor.Current = Cursors.WaitCursor

            'get the folder data of that particular user's folder 
            Dim objDocument As New RASLibrary.Documents()
            ' Each combo entry is "ras_name - org_name". ReceiveFiles later splits it back on " -
            ' ".
            Dim refreshData As RASLibrary.clientRefreshData = objDocument.SS_clientsUploadsRefresh(strToken)

            cboClients.Items.Clear()
            If (refreshData.client_uploads.Count = 0) Then
                cboClients.Items.Add("No Pending Clients")
            Else
                cboClients.Items.Add("Select a Pending Client ...")
                For Each client In refreshData.client_uploads
                    cboClients.Items.Add(client.ras_name + " - " + client.org_name)
                Next
            End If
            cboClients.SelectedIndex = 0
        Catch
        End Try
        'change the cursor back to normal'
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Without a login there is no token, so the refresh is skipped.
    ''' </summary>
    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        If (Me.SS_LoggedIn) Then
            RefreshClients()
        End If
    End Sub

    'Review\FirmOffice\
    Private Sub ReceiveFiles()
        'create log file
        Dim log As StreamWriter = File.AppendText(My.Application.Info.DirectoryPath + "\" + "receiver.log")
        ' receiver.log is appended across runs, while this file is truncated so it holds only the
        ' current run.
        Dim llog As StreamWriter = File.CreateText(My.Application.Info.DirectoryPath + "\" + "receiver.last.log")

        'parse clients name
        Dim clientName As String = Regex.Split(cboClients.SelectedItem.ToString, " - ").First

        'default writing to control file in case of a crash
        MakeDiagsHeader()
        ' The same header goes into both logs so each file can be read on its own.
        For Each m As String In DiagsHeader
            log.WriteLine(m)
        Next
        log.WriteLine("")
        log.WriteLine("ID: " & SRusername)
        log.WriteLine("")
        ' but in addition write to the latest and final log file
        For Each m As String In DiagsHeader
            llog.WriteLine(m)
        Next
        llog.WriteLine("")
        llog.WriteLine("ID: " & SRusername)
        llog.WriteLine("")

        log.WriteLine(DateTime.Now.ToString("MM/dd/yyyy  HH:mm:ss") & " " & "objDocuments.secureDownloadUrls()")
        log.WriteLine("")


        'create the user request object
        Dim objDocuments As New RASLibrary.Documents()

        'invoke the secureDownloadUrls(' method on the objDocuments object'
        Dim downloadUrls As List(Of RASLibrary.downloadFilesData) = objDocuments.SS_secureDownloadUrls(strToken, clientName)

        'debug message: show how many urls downloaded
        If (downloadUrls.Count > 0) Then
            llog.WriteLine("Files retrieved:")
            For Each downloadFile In downloadUrls
                'write each download object from s3 to the folder
                Try
                    ' Entries with an empty file name are skipped.
                    If (downloadFile.s3file <> "") Then

                        ' The folder is named after the whole combo text. The server calls use
                        ' only clientName, the part before " - ".
                        Dim clientFolder As String = strDownloadFolder + "\" + GlobalFunctions.SafeFolderName(cboClients.SelectedItem.ToString)
                        ' s3path is appended directly after its slashes are turned into
                        ' backslashes. For example, "/tax/" under "...\documents\A1 - Org" gives
                        ' "...\documents\A1 - Org\tax\", and the file name is added after that.
                        Dim transferFolder As String = clientFolder + downloadFile.s3path.Replace("/", "\")
                        ' Both the folder and the full file path are checked. An s3path or s3file
                        ' containing ".." that resolves above clientFolder fails here before
                        ' anything is created.
                        If Not IsWithinFolder(clientFolder, transferFolder) OrElse Not IsWithinFolder(clientFolder, transferFolder + downloadFile.s3file) Then
                            ' The throw is caught by this item's Catch. It is logged, and the loop
                            ' moves on to the next file.
                            Throw New IOException("Download path is outside the client folder: " + downloadFile.s3path + downloadFile.s3file)
                        End If
                        'check for folder existence and create if necessary
                        Directory.CreateDirectory(transferFolder)
                        'write the file
                        objDocuments.download(downloadFile.s3url, transferFolder + downloadFile.s3file)
                        ' delete the file in the ss folder
                        objDocuments.SS_deleteFile(strToken, clientName, downloadFile)
                        ' This line is reached only after download and SS_deleteFile both
                        ' returned, so a file whose download failed stays on the server.
                        AddMessage("Downloaded: " + transferFolder + downloadFile.s3file)
                        log.WriteLine("Downloaded: " + transferFolder + downloadFile.s3file)
                        llog.WriteLine(transferFolder + downloadFile.s3file)
                        ' Repaints the form so each Downloaded message shows while the loop runs.
                        Refresh()
                    End If
                Catch ex As Exception
                    ' One failed file does not stop the others. The exception text goes to both
                    ' logs.
                    log.WriteLine(ex)
                    llog.WriteLine(ex)
                End Try

            Next
            ' Both logs are closed before they are sent, so SendFile reads complete files.
            log.WriteLine("")
            log.Close()
            llog.WriteLine("")
            llog.Close()
            AddMessage("Download(s) complete.")
            ' delete the record from getSS's queue
            objDocuments.SS_DeleteFromQ(strToken, clientName)
            ' The queue entry is removed even when some files failed. The combo drops the client
            ' and returns to the placeholder.
            cboClients.Items.Remove(cboClients.SelectedItem)
            cboClients.SelectedIndex = 0
            ' The logs are sent under the client's name, not under gUser.
            AxRAClient1.Username = clientName
            ' Each SendFile waits for stComplete before the next one starts. The two sends run in
            ' sequence.
            AxRAClient1.SendFile(My.Application.Info.DirectoryPath + "\" + "receiver.log")
            rsyncProcessing = True
            While rsyncProcessing
                Application.DoEvents()
            End While
            AxRAClient1.SendFile(My.Application.Info.DirectoryPath + "\" + "receiver.last.log")
            rsyncProcessing = True
            While rsyncProcessing
                Application.DoEvents()
            End While
            ' Only the per-run log is deleted. receiver.log stays and keeps growing.
            File.Delete(My.Application.Info.DirectoryPath + "\" + "receiver.last.log")
        Else
            ' The logs are closed here too, so the header-only files are released.
            AddMessage("No files to receive." & vbCrLf)
            log.Close()
            llog.Close()
        End If

    End Sub

    ''' <summary>
    ''' GetFullPath resolves "." and ".." segments. Appending a separator to both paths stops a
    ''' false match on a sibling. For example, base "C:\d\A1\" does not prefix "C:\d\A12\", and a
    ''' target equal to the base returns True. The comparison ignores case, as Windows paths do.
    ''' </summary>
    Private Shared Function IsWithinFolder(baseFolder As String, target As String) As Boolean
        Dim basePath As String = Path.GetFullPath(baseFolder).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar
        Dim fullTarget As String = Path.GetFullPath(target).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar
        Return fullTarget.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        ' Item 0 is always a placeholder ("Select a Pending Client ...", "No Pending Clients" or
        ' the login prompt), never a client.
        If (cboClients.SelectedIndex > 0) Then
            ' The message box is cleared so only this download's messages show.
            ClearMessageBox()
            ReceiveFiles()
        Else
            MyMessageBox.ShowBox("Select a client from the drop down menu")
        End If
    End Sub

    Private Sub tvFavoritesLoad()

        tvFavorites.Nodes.Clear()
        tvFavorites.ImageList = iconList

        AddSpecialFolderRootNode(tvFavorites, SpecialNodeFolders.Desktop, iconList)
        AddSpecialFolderRootNode(tvFavorites, SpecialNodeFolders.MyDocuments, iconList)

        ' These folders are added by fixed path under USERPROFILE, whether or not they exist.
        AddRegularFolderRootNode(tvFavorites, Environment.GetEnvironmentVariable("USERPROFILE") + "\Downloads", iconList)
        AddRegularFolderRootNode(tvFavorites, Environment.GetEnvironmentVariable("USERPROFILE") + "\Google Drive", iconList)
        AddRegularFolderRootNode(tvFavorites, Environment.GetEnvironmentVariable("USERPROFILE") + "\Dropbox", iconList)

        ' use the folders.txt file if it exits to add any additional folders
        If File.Exists("folders.txt") Then
            ' folders.txt is found relative to the current working directory, not the tool folder.
            ' Each line becomes one root node.
            Dim lines As Object = File.ReadLines("folders.txt")
            For Each line As String In lines
                AddRegularFolderRootNode(tvFavorites, line, iconList)
            Next
        End If
    End Sub

    Private Sub tvAllLoad()
        tvAll.Nodes.Clear()
        tvAll.ImageList = iconList
        AddSpecialFolderRootNode(tvAll, SpecialNodeFolders.Desktop, iconList)
        AddSpecialFolderRootNode(tvAll, SpecialNodeFolders.MyDocuments, iconList)
        ' The All tree lists the drives as well as the two special folders.
        AddDriveRootNodes(tvAll, iconList)
    End Sub

    Sub SSInitialize()
        'image sizes
        iconList.ImageSize = New System.Drawing.Size(20, 20)
        'initial panel sizes
        panFavorites.Height = 449
        ' 449 and 25 are the expanded and collapsed heights that btnFavorites_Click and
        ' btnAll_Click test for.
        panAll.Height = 25
        'initial mode
        tvSelected = "Favorites"
        'get the folder icons and populate each treeview
        AddSpecialAndStandardFolderImages(iconList)
        ' The folder images are loaded before the trees, so the nodes can use their image keys.
        tvFavoritesLoad()
        tvAllLoad()

    End Sub

    ''' <summary>
    ''' The node's ImageKey marks its kind: "Desktop", a drive root containing ":\", or a regular
    ''' folder. Regular folders always expand. A drive expands only if it is ready or its path
    ''' exists. A drive that fails both tests is not expanded.
    ''' </summary>
    Private Sub tv_BeforeExpand(sender As Object, e As TreeViewCancelEventArgs) Handles tvFavorites.BeforeExpand, tvAll.BeforeExpand

        'make sure we can actually read the drives were adding
        Dim isDriveReady As Boolean = (From d In DriveInfo.GetDrives Where d.Name = e.Node.ImageKey Select d.IsReady).FirstOrDefault

        ' FirstOrDefault returns False when no drive name equals the key, so that part of the test
        ' matters only for drive roots.
        If ((e.Node.ImageKey <> "Desktop" AndAlso (e.Node.ImageKey.Contains(":\") = False)) _
            OrElse isDriveReady _
            OrElse Directory.Exists(e.Node.ImageKey)) Then
            'Expand the current node.'
            e.Node.Nodes.Clear()
            ' Tag holds the folder path. The "Empty" placeholder is cleared first, so only real
            ' children remain.
            AddChildNodes(e.Node, e.Node.Tag.ToString, iconList)
        ElseIf e.Node.ImageKey = "Desktop" Then
            e.Node.Nodes.Clear()
            Dim CommonDesktop As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory)
            Dim UserDesktop As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

            ' The Desktop node merges the user's and the shared desktop, with the user's entries
            ' first.
            AddChildNodes(e.Node, UserDesktop, iconList)
            AddChildNodes(e.Node, CommonDesktop, iconList)
        Else
            '-cancel@ = true  prevents expanding the current node.'
            e.Cancel = True

            'message if the node can't be expanded'
            MessageBox.Show("The CD or DVD drive is empty.", "Drive Info...", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub


    ''' <summary>
    ''' Children are rebuilt on every expand. A collapse drops them and adds an "Empty" placeholder
    ''' so the expand sign stays visible.
    ''' </summary>
    Private Sub tv_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles tvFavorites.AfterCollapse, tvAll.AfterCollapse
        'When a node collapses, we erase its child nodes'
        'and add the "Empty" node so that it shows the + symbol next to it again'
        e.Node.Nodes.Clear()
        e.Node.Nodes.Add("Empty")
    End Sub

    ''' <summary>
    ''' The two panels switch heights, and tvSelected records which tree is open. btnAll_Click
    ''' mirrors this logic.
    ''' </summary>
    Private Sub btnFavorites_Click(sender As Object, e As EventArgs) Handles btnFavorites.Click
        If panFavorites.Height = 449 Then
            panFavorites.Height = 25
            btnFavorites.Image = My.Resources.expandarrow
            panAll.Height = 449
            btnAll.Image = My.Resources.collapsearrow
            tvSelected = "All"
        Else
            panFavorites.Height = 449
            btnFavorites.Image = My.Resources.collapsearrow
            panAll.Height = 25
            btnAll.Image = My.Resources.expandarrow
            tvSelected = "Favorites"
        End If
    End Sub

    ''' <summary>
    ''' Same toggle as btnFavorites_Click, tested from the All panel's side.
    ''' </summary>
    Private Sub btnAll_Click(sender As Object, e As EventArgs) Handles btnAll.Click
        If panAll.Height = 449 Then
            panAll.Height = 25
            btnAll.Image = My.Resources.expandarrow
            panFavorites.Height = 449
            btnFavorites.Image = My.Resources.collapsearrow
            tvSelected = "Favorites"
        Else
            panAll.Height = 449
            btnAll.Image = My.Resources.collapsearrow
            panFavorites.Height = 25
            btnFavorites.Image = My.Resources.expandarrow
            tvSelected = "All"
        End If
    End Sub

    Private Sub ClearSecureSendFolder()
        ' Only the list view is emptied. No files on disk are touched.
        lvSecureSend.Items.Clear()
    End Sub

    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        ClearSecureSendFolder()
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        Try

            For Each item As ListViewItem In lvSecureSend.SelectedItems
                lvSecureSend.Items.Remove(item)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only nodes below the root whose Tag is an existing file are added, so folders and roots are
    ''' ignored. And evaluates both sides, so a missing node or Tag throws into the empty Catch.
    ''' </summary>
    Private Sub tv_DoubleClick(sender As Object, e As EventArgs) Handles tvFavorites.DoubleClick, tvAll.DoubleClick
        Try
            Dim tv As TreeView = TryCast(sender, TreeView)
            If tv.SelectedNode.Level > 0 And File.Exists(tv.SelectedNode.Tag.ToString) Then ' only allow files
                AddTreeNodeToSecureSend(tv.SelectedNode, lvSecureSend, iconList)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnTransferRetrieveData_Click(sender As Object, e As EventArgs) Handles btnTransferRetrieveData.Click

        ' The checks run in order, so only the first problem is reported.
        If username.Text = "" Then
            MyMessageBox.ShowBox("Please enter a client ID")
        ElseIf password.Text = "" Then
            MyMessageBox.ShowBox("Please enter a client password")
        ElseIf NoClick = 1 Then
            MyMessageBox.ShowBox("You can not use this button" + vbLf + "while a transfer is in progress")
        Else
            ClearMessageBox()
            ' Leading zeros are removed from the ID before it becomes gUser.
            gUser = RemoveLeadingZeros(username.Text)
            gPassword = password.Text
            ' FirmFROM's wait loops call DoEvents, which can dispatch further clicks. NoClick = 1
            ' makes those clicks show a message instead of starting a second transfer.
            NoClick = 1
            FirmFROM()
            username.Text = ""
            password.Text = ""
            NoClick = 0
            ' After a retrieve, only the retrieve list is refreshed.
            RefreshcbRetrieves()
        End If
    End Sub

    Private Sub btnTransferExploreFolders_Click(sender As Object, e As EventArgs) Handles btnTransferExploreFolders.Click
        RunThis(RASFolder)
    End Sub

    Private Sub btnTransferSendToClient_Click(sender As Object, e As EventArgs) Handles btnTransferSendToClient.Click

        If username.Text = "" Then
            MyMessageBox.ShowBox("Please enter a client ID")
        ElseIf password.Text = "" Then
            MyMessageBox.ShowBox("Please enter a client password")
        ElseIf NoClick = 1 Then
            MyMessageBox.ShowBox("You can not use this button" + vbLf + "while a transfer is in progress")
        Else
            ClearMessageBox()
            gUser = RemoveLeadingZeros(username.Text)
            gPassword = password.Text
            NoClick = 1
            ' FirmTO pushes only when FirmFROM has set the FirmFrom flag earlier.
            FirmTO()
            username.Text = ""
            password.Text = ""
            NoClick = 0
            RefreshcbSends()
        End If
    End Sub

    Private Sub btnTransferSendToOffice_Click(sender As Object, e As EventArgs) Handles btnTransferSendToOffice.Click

        If username.Text = "" Then
            MyMessageBox.ShowBox("Please enter a client ID")
        ElseIf password.Text = "" Then
            MyMessageBox.ShowBox("Please enter a client password")
        ElseIf NoClick = 1 Then
            MyMessageBox.ShowBox("You can not use this button" + vbLf + "while a transfer is in progress")
        Else
            ClearMessageBox()
            ' Unlike the other two transfer buttons, this one uses the ID as typed, with no zero
            ' stripping.
            gUser = username.Text
            gPassword = password.Text
            NoClick = 1
            STOContinue.Show()
            username.Text = ""
            password.Text = ""
            NoClick = 0
            RefreshcbSends()
        End If
    End Sub


    Private Sub btnSupportTicket_Click(sender As Object, e As EventArgs) Handles btnSupportTicket.Click
        ' The support page opens only after the RAS API login. Otherwise the user is told to log
        ' in first.
        If RASAPI_LoggedIn Then
            Process.Start("https://firms.portal.example/ClientsAndFirms/Firms/LoginPage/" + Uri.EscapeDataString(_strUsername) + "/" + Uri.EscapeDataString(_strPassword) + "/OpenTicket")
        Else
            MyMessageBox.ShowBox("Click Login button above")
        End If
    End Sub

    Private Sub btnSupportSpeedTest_Click(sender As Object, e As EventArgs) Handles btnSupportSpeedTest.Click
        OpenWebPage("https://www.speedtest.net")
    End Sub

End Class
