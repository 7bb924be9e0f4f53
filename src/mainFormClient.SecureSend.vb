' Runs the secure-send and receive tab of the client form: folder trees feed a list of queued
' files, SendFiles uploads that list after a login, and ReceiveFiles downloads waiting files into
' SRFolder. The methods share state. SendLogin sets strToken, which both transfer routines check
' before going on. tvSelected records which of the two stacked panels is open. rsyncProcessing is
' raised around each AxRAClient1.SendFile call, and the code pumps messages until the flag is
' cleared. Tree nodes load their children when expanded and are reduced to one "Empty" placeholder
' when collapsed, so every folder is re-read on each expand. The remaining handlers launch helper
' programs, test ports or start transfer jobs, guarded by NoClick.
Imports System.IO
Imports RASLibrary
Imports Microsoft.VisualBasic.FileIO.FileSystem

Partial Class mainFormClient
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Queue of files to send. SendFiles matches each item's Text against the paths returned by the
	''' service and treats its Tag as the local full path to upload.
	''' </summary>
	Private WithEvents lvSecureSend As System.Windows.Forms.ListView
	''' <summary>
	''' Header buttons of the two stacked panels. Each click swaps which panel is 449 pixels tall
	''' and which is 25, and updates tvSelected to match.
	''' </summary>
	Private WithEvents btnFavorites As System.Windows.Forms.Button
	Private WithEvents btnAll As System.Windows.Forms.Button
	
	'This variable is used to track which treeview is selected.
	'"Favorites" to denote MY SHORTCUTS is selected
	'"All" to denote ALL FOLDERS is selected

	Private Function NeedsCopyToBackupFolder(ByVal TheWildCard As String
	) As Boolean
		
		' Returns True if any file in gDirectory matching TheWildCard is missing from
		' gDirectory\backup or is newer than its backup copy. Returns False when nothing matches.
		' Any exception, such as gDirectory not existing, also returns True.
		Try
			
			' Starts False and is only ever set to True, so one missing or newer file decides the
			' result for the whole set.
			NeedsCopyToBackupFolder = False
			
			dim transferFileDate As Date
			dim backupFileDate As Date
			Dim sMatchingFilenamesArray() As String = IO.Directory.GetFiles(gDirectory,TheWildCard)
			dim sShortFilename As String

			For Each strLongFullFileName As String In sMatchingFilenamesArray
				' Strips the folder and one separator from the full path. For example, gDirectory
				' "C:\T" and "C:\T\a.dat" give "a.dat". This assumes gDirectory has no trailing
				' backslash.
				sShortFilename = strLongFullFileName.Substring(gDirectory.Length + 1)
				
				If File.Exists (gDirectory + "\backup\" + sShortFilename) Then

					'get the date, hour, minutes and seconds of when the transfer file was last written to.
					'We will compare this date with what is in the backup folder
					transferFileDate = System.IO.File.GetLastWriteTime(strLongFullFileName)
					backupFileDate = System.IO.File.GetLastWriteTime(gDirectory + "\backup\" + sShortFilename)

					'If the file in the transfer folder is newer than that in the backup folder
					'then return TRUE that we should copy the file
					If DateDiff(DateInterval.Second,backupFileDate, transferFileDate) > 0 Then
						NeedsCopyToBackupFolder = True
					End If
				Else
					'if the file doesn't yet exist in the backup folder, then return TRUE
					NeedsCopyToBackupFolder = True					
				End If
				
			Next
			
		Catch ex As Exception
			NeedsCopyToBackupFolder = True					
		End Try

	End Function
	
	''' <summary>
	''' Logs in under the "client" role and keeps the token in strToken. On any failure strToken is
	''' emptied, which SendFiles and ReceiveFiles test in order to stop.
	''' </summary>
	private sub SendLogin(strUsername As String, strPassword As String)
		try
			dim objGov As new Governance
			objLogin = objGov.login(strUsername, strPassword, "client")
			strToken = objLogin.token
		catch ex As Exception
			strToken = ""
			' Tells an unauthorized account apart from bad credentials only by the exact exception
			' text. Any other error shows the credentials message.
			if ex.Message = "User not authorized" then
				MyMessageBox.ShowBox("User not authorized")				
			Else
                MyMessageBox.ShowBox("ID or password was not correct")
            End If
		End Try
	End Sub

	''' <summary>
	''' Creates SRFolder before adding it as a root, so received files and the Downloads folder are
	''' always browsable here.
	''' </summary>
	private sub tvMyDocumentsLoad ()
		'Make sure the transfer folder exists on the disk
		If Not directory.Exists(SRFolder) Then
			GlobalFunctions.MakeFolder(SRFolder)
		End If
			
	    tvMyDocuments.Nodes.Clear()
		tvMyDocuments.ImageList = iconList
		AddRegularFolderRootNode(tvMyDocuments, SRFolder, iconList)
        AddRegularFolderRootNode(tvMyDocuments, Environment.GetEnvironmentVariable("USERPROFILE") + "\Downloads", iconList)
    End Sub

	''' <summary>
	''' Builds the shortcut tree from fixed user folders, then adds one extra root per line of
	''' folders.txt.
	''' </summary>
	Private Sub tvFavoritesLoad()

	    tvFavorites.Nodes.Clear()
		tvFavorites.ImageList = iconList
		AddSpecialFolderRootNode(tvFavorites, SpecialNodeFolders.Desktop, iconList)
        AddSpecialFolderRootNode(tvFavorites, SpecialNodeFolders.MyDocuments, iconList)    
		AddRegularFolderRootNode(tvFavorites, Environment.GetEnvironmentVariable("USERPROFILE") + "\Downloads", iconList)
        AddRegularFolderRootNode(tvFavorites, Environment.GetEnvironmentVariable("USERPROFILE") + "\Google Drive", iconList)
        AddRegularFolderRootNode(tvFavorites, Environment.GetEnvironmentVariable("USERPROFILE") + "\Dropbox", iconList)

        ' folders.txt is a relative path, so it is looked up in the process's current directory.
        ' Each line is passed on as is, with no trimming or existence check here.
        If File.Exists("folders.txt") Then
            Dim lines = File.ReadLines("folders.txt")
            For Each line As String In lines
                AddRegularFolderRootNode(tvFavorites, line, iconList)
            Next
        End If

    End Sub
	
	''' <summary>
	''' Desktop and Documents come first, followed by one root for each drive found by
	''' AddDriveRootNodes.
	''' </summary>
	Private Sub tvAllLoad()

	    tvAll.Nodes.Clear()
	    tvAll.ImageList = iconList
		AddSpecialFolderRootNode(tvAll, SpecialNodeFolders.Desktop, iconList)
        AddSpecialFolderRootNode(tvAll, SpecialNodeFolders.MyDocuments, iconList)
		AddDriveRootNodes(tvAll, iconList)
		
	End Sub

	''' <summary>
	''' The images are added before the trees load, so the nodes the loaders create can refer to
	''' image keys that already exist.
	''' </summary>
	Public Sub SSInitialize()
				
		'Set the icon size of the image list							
		iconList.ImageSize = New Size (20,20)
		
		'Set the start up position of the two panels
		panFavorites.Height = 449
		' 449 and 25 are the expanded and collapsed heights. The panel button handlers compare
		' against exactly 449, so these values must stay in step with them.
		panAll.Height = 25
		
		'Set the start up value that determines which treeview is selected
		tvSelected = "Favorites"
		
		'Add all the standard icons to the list
		AddSpecialAndStandardFolderImages(iconList)

		'Initialize the secure send directory
		tvFavoritesLoad()	
		tvAllLoad()
		tvMyDocumentsLoad()
									
	End Sub
	
	''' <summary>
	''' A node's ImageKey also tells its kind: "Desktop", a drive root name such as "D:\", or an
	''' ordinary folder.
	''' </summary>
	Private Sub tv_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvAll.BeforeExpand, tvMyDocuments.BeforeExpand, tvFavorites.BeforeExpand

    	' True only when some drive's Name equals this ImageKey and that drive is ready. For a key
    	' that is not a drive, FirstOrDefault gives False.
    	Dim ReadyDrives As Boolean = (From d As DriveInfo In DriveInfo.GetDrives() Where d.Name = e.Node.ImageKey Select d.IsReady).FirstOrDefault
		' AndAlso binds tighter than OrElse, so this reads: (not Desktop and no ":\") or a ready
		' drive or an existing directory. For example, an empty disc drive "E:\" contains ":\", is
		' not ready and does not exist, so it falls to the Else branch.
		If e.Node.ImageKey <> "Desktop" AndAlso Not e.Node.ImageKey.Contains(":\") OrElse ReadyDrives OrElse Directory.Exists(e.Node.ImageKey) Then
			e.Node.Nodes.Clear ()
	        ' Clearing first removes the "Empty" placeholder left by a collapse. The real children
	        ' are then read from the path kept in Tag.
	        AddChildNodes(e.Node, e.Node.Tag.ToString, iconList)
		Else
			' The Desktop node combines the user's desktop and the shared desktop into one list of
			' children.
			If e.Node.ImageKey = "Desktop" Then
		    	e.Node.Nodes.Clear ()
		        Dim CommonDesktopPath = System.Environment.GetFolderPath (Environment.SpecialFolder.CommonDesktopDirectory)
		        Dim UserDesktopPath = System.Environment.GetFolderPath (Environment.SpecialFolder.Desktop)
		        AddChildNodes(e.Node, UserDesktopPath, iconList)
		        AddChildNodes(e.Node, CommonDesktopPath, iconList)
		    Else
		        ' Cancelling keeps the node collapsed. The message assumes the only unready case
		        ' is a removable disc with nothing in it.
		        e.Cancel = True
		        MessageBox.Show ("The CD or DVD drive is empty.", "Drive Info...", MessageBoxButtons.OK, MessageBoxIcon.Information)
		    End If
		End If
	
    End Sub
	
	Private Sub tv_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvAll.AfterCollapse, tvMyDocuments.AfterCollapse, tvFavorites.AfterCollapse

        ' The single placeholder child keeps the expand marker visible without reading the folder
        ' until the node is opened again.
        e.Node.Nodes.Clear()
        e.Node.Nodes.Add("Empty")

    End Sub
	
	Private Sub btnSelect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSelect.Click

        'Obtain the treenode that is currently selected
        Dim currentTreeNode As TreeNode
        ' Only the open panel's tree is used. Files in tvMyDocuments reach the queue only by
        ' double-click.
        If tvSelected = "Favorites" Then
            currentTreeNode = tvFavorites.SelectedNode
        Else
            currentTreeNode = tvAll.SelectedNode
        End If
		AddTreeNodeToSecureSend(currentTreeNode,lvSecureSend, iconList)

	End Sub

    Private Sub btnFavorites_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFavorites.Click
		
		' Works as an accordion: whichever panel is expanded collapses and the other opens, and
		' tvSelected follows the tree that is now visible.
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

    Private Sub btnAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAll.Click

		' Mirror of btnFavorites_Click, starting from the All panel's height.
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
        lvSecureSend.Items.Clear()
    End Sub
	
	Private Sub btnClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClear.Click

		ClearSecureSendFolder()
	
	End Sub
	
	Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click

		Try
			' Removes every selected entry from the queue. Any exception during removal is
			' ignored.
			For Each itm As ListViewItem In lvSecureSend.SelectedItems
                lvSecureSend.Items.Remove(itm)
            Next
        Catch ex As Exception
        
        End Try
		
	End Sub

    Private Sub btnSecureSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSecureSend.Click
		ClearMessageBox()
		SendFiles()
	End Sub

    Private Sub SendFiles()
		Dim strFile As StreamWriter
		Dim SSfile As StreamWriter

        Dim intFileCount As Integer = 0

        'strFile The file we send to the server that contains the details of the files we are sending
        'SSfile File we send to the receiver. This file has the list of files being sent

        If password.Text = "" Then
			' The password is checked before any log is opened, so this exit leaves nothing to
			' close.
			MyMessageBox.ShowBox("Please enter a password")
			return
		End If
		
		Try
            If lvSecureSend.Items.Count = 0 Then
                MyMessageBox.ShowBox("Please select files to send")
                Return
            End If

            ' sender.log grows across runs. sender.last.log is recreated on each send and holds
            ' only this run's record.
            strFile = File.AppendText(My.Application.Info.DirectoryPath & "\sender.log")
			SSfile = File.CreateText(My.Application.Info.DirectoryPath & "\sender.last.log")
			' MakeDiagsHeader fills DiagsHeader, and the same header is written to both logs.
			MakeDiagsHeader()

			For Each thing as String in DiagsHeader
                strFile.WriteLine (thing)
			Next
            strFile.WriteLine("")

            For Each thing as String in DiagsHeader
                SSFile.WriteLine (thing)
			Next
            SSFile.WriteLine("")
			Cursor = System.Windows.Forms.Cursors.WaitCursor
			' The timestamp is month/day/year, two spaces, then 24-hour time.
			strFile.WriteLine(Date.Now.ToString("MM/dd/yyyy  HH:mm:ss") & " SendLogin()")
			SendLogin(gUser, password.Text)
			' An empty token means the login failed. Both logs are closed here, and Finally then
			' reports zero files.
			If strToken = "" Then
		        AddMessage (Message3)
				strFile.Close
				SSFile.Close
				Return
			End If
		
			AddMessage(Message2)
			SSProgressBar.Visible = True
			
			Dim arrayFileName As New List(Of String)
            Dim arrayUpload As List(Of uploadFilesData)
	
			For Each item As ListViewItem In lvSecureSend.Items
                ' The service takes forward slashes. For example, "Reports\q1.pdf" is sent as
                ' "Reports/q1.pdf", and the returned s3path is converted back to find the item.
                arrayFileName.Add(item.Text.Replace("\", "/"))
            Next
			strFile.WriteLine(Date.Now.ToString("MM/dd/yyyy  HH:mm:ss") & " objDocuments.secureUploadUrls()")
			strFile.WriteLine("")
			Dim objDocuments As new Documents
		    arrayUpload = objDocuments.SS_secureUploadUrls(strToken, arrayFileName.ToArray)
	
            'before we upload any files check that none are locked
            For Each uploadRecord As uploadFilesData In arrayUpload
                ' This is an exact, not prefix, text match from index 0, which also searches
                ' subitems, mapping each returned record back to its queued item.
                Dim itm As ListViewItem = lvSecureSend.FindItemWithText(uploadRecord.s3path.Replace("/", "\"), True, 0, False)
                ' Every file is checked before any upload, so a locked file stops the whole batch
                ' with nothing sent. The Finally block still runs and reports zero files.
                If IsFileLocked(itm.Tag.ToString) Then
                    MyMessageBox.ShowBox("Please close any open documents and try again")
                    strFile.Close()
                    SSFile.Close()
                    Exit Sub
                End If
            Next

            SSFile.WriteLine ("Files sent:")
            For Each uploadRecord As uploadFilesData In arrayUpload
                Dim itm As ListViewItem = lvSecureSend.FindItemWithText(uploadRecord.s3path.Replace("/", "\"), True, 0, False)
                Try
                    strFile.WriteLine ("Calling objDocuments.upload() for file: " & itm.Tag.ToString)
                    ' Uploads the local file named by Tag to the URL the service returned for it.
                    objDocuments.upload(uploadRecord.s3url, itm.Tag.ToString)
                    AddMessage("Uploaded: " & itm.Tag.ToString)
                    strFile.WriteLine(" Upload() Response: " & itm.Tag.ToString)
                    SSFile.WriteLine(itm.Tag.ToString)
                    ' Only uploads that return without throwing are counted. A failure is written
                    ' only to sender.log.
                    intFileCount = intFileCount + 1
                Catch ex As Exception
                    strFile.WriteLine(ex)
                End Try
                ' The item leaves the queue whether or not its upload succeeded.
                itm.Remove()
                lvSecureSend.Refresh()
            Next

        Catch ex As Exception
			' strFile is Nothing if the failure happened before the log was opened.
			If strFile IsNot Nothing Then strFile.WriteLine(ex)
		Finally
			Cursor = System.Windows.Forms.Cursors.Default
			SSProgressBar.Visible = False
			' Both logs are closed before they are sent, so the files on disk are complete.
			if intFileCount > 0 Then
                strFile.WriteLine("Number of Files=" & intFileCount)
				strFile.WriteLine("")
				strFile.Close
				SSFile.WriteLine("Number of Files=" & intFileCount)
				SSFile.WriteLine("")
				SSFile.Close
		        AddMessage("Upload(s) Complete") 
				AddMessage ("Number of Files=" & intFileCount)
                Dim objDocuments As New Documents
                objDocuments.SS_sendRasNotification(gUser)
				' Each send waits by pumping messages until rsyncProcessing is cleared, so the two
				' logs go out one after the other while the form stays responsive.
				AxRAClient1.SendFile(My.Application.Info.DirectoryPath & "\sender.log")
                rsyncProcessing = True
                Do While rsyncProcessing = True
                    Application.DoEvents()
                Loop
                AxRAClient1.SendFile(My.Application.Info.DirectoryPath & "\sender.last.log")
                rsyncProcessing = True
                Do While rsyncProcessing = True
                    Application.DoEvents()
                Loop
                ' Only the per-run log is removed after sending. sender.log is kept and keeps
                ' growing.
                File.Delete(My.Application.Info.DirectoryPath & "\sender.last.log")
            Else
		        AddMessage("Upload Issue")
				AddMessage("Number of Files=0")
				If strFile IsNot Nothing Then strFile.Close()
				If SSfile IsNot Nothing Then SSfile.Close()
			End If
		End Try
	End Sub
	
	Private Sub ReceiveFiles()

        ' These receive logs follow the same scheme as the send logs: an appended history file
        ' plus a per-run file that is recreated each time.
        Dim strFile As StreamWriter = File.AppendText(My.Application.Info.DirectoryPath & "\receiver.SR.log")
        Dim SSfile As StreamWriter = File.CreateText(My.Application.Info.DirectoryPath & "\receiver.SR.last.log")
        Dim strUsername As String = gUser
        MakeDiagsHeader()
		For Each thing as String In DiagsHeader
            strFile.WriteLine (thing)
        Next
        strFile.WriteLine("RAS Secure Documents Folder: " & SRFolder)
        strFile.WriteLine("")
		For Each thing as String In DiagsHeader
            SSFile.WriteLine (thing)
		Next
        SSFile.WriteLine("RAS Secure Documents Folder: " & SRFolder)
        SSFile.WriteLine("")
        strFile.WriteLine(Date.Now.ToString("MM/dd/yyyy  HH:mm:ss") & " objDocuments.secureDownloadUrls()")
        strFile.WriteLine("")

		dim objDocuments As New Documents
		' Uses the password typed on the form, just as SendFiles does.
		SendLogin(gUser,password.Text )

		If strToken = "" Then
			AddMessage (Message3)
			strFile.Close
			SSFile.Close
			Exit Sub
		End If
	
		' Nothing is downloaded until the service reports the account ready. Both logs are closed
		' on each early exit, and when either call to the service throws.
		Dim arrayDownload As List(Of downloadFilesData)
		Try
			if objDocuments.SR_IsIDReady (strToken) = False then
                AddMessage("Data not ready")
				strFile.WriteLine("Data not ready")
				strFile.Close
				SSFile.Close
				Exit Sub
			End If

            arrayDownload = objDocuments.SR_secureDownloadUrls(strToken, strUsername)
		Catch
			strFile.Close
			SSFile.Close
			Throw
		End Try
        ' With nothing waiting, the logs are closed and neither sent nor deleted.
        If arrayDownload.Count > 0 Then
            SSFile.WriteLine("Files retrieved:")
            For Each downloadRecord As downloadFilesData In arrayDownload
                Try
                    ' Records with an empty s3file are skipped without logging.
                    If Not downloadRecord.s3file = "" Then
                        ' SRFolder is joined directly to the service path with its slashes
                        ' flipped. For example, "C:\SR" and "/a/b/" give "C:\SR\a\b\".
                        Dim strDirectoryName As String = SRFolder & downloadRecord.s3path.Replace("/", "\")
                        ' Refuses any record whose resolved path would land outside SRFolder, such
                        ' as one whose path contains "..".
                        If Not IsPathInsideFolder(SRFolder, strDirectoryName & downloadRecord.s3file) Then
                            strFile.WriteLine("Skipped file outside of RAS Secure Documents Folder: " & downloadRecord.s3path & downloadRecord.s3file)
                            Continue For
                        End If
                        Directory.CreateDirectory(strDirectoryName)
                        objDocuments.download(downloadRecord.s3url, strDirectoryName & downloadRecord.s3file)
                        ' The service copy is deleted only after the download returns without
                        ' throwing. A failed download leaves it there and logs the exception.
                        objDocuments.SR_deleteFile(strToken, strUsername, downloadRecord)

                        AddMessage("Downloaded: " & strDirectoryName & downloadRecord.s3file)
                        strFile.WriteLine("Downloaded: " & strDirectoryName & downloadRecord.s3file)
                        SSFile.WriteLine(strDirectoryName & downloadRecord.s3file)
                        Me.Refresh()
                    End If
                Catch ex As Exception
                    strFile.WriteLine(ex)
                End Try
            Next
            strFile.WriteLine("")
            strFile.Close()
            SSFile.WriteLine("")
            SSFile.Close()

            'Need to refresh the MyDocuments Treeview after each receive
            tvMyDocumentsLoad()

			AddMessage ("Download(s) complete.")
            ' Runs once, after every record has been processed.
            objDocuments.SR_DeleteFromQ(strToken, strUsername)

            AxRAClient1.SendFile(My.Application.Info.DirectoryPath & "\receiver.SR.log")
            rsyncProcessing = True
            Do While rsyncProcessing = True
                Application.DoEvents()
            Loop

            AxRAClient1.SendFile(My.Application.Info.DirectoryPath & "\receiver.SR.last.log")
            rsyncProcessing = True
            Do While rsyncProcessing = True
                Application.DoEvents()
            Loop
            ' As with sending, only the per-run log is deleted once both logs have gone out.
            File.Delete(My.Application.Info.DirectoryPath & "\receiver.SR.last.log")
        Else
            AddMessage ("No files to receive." & vbCrLf)
            strFile.Close()
            SSFile.Close()
		End If
	End Sub

    Private Function IsPathInsideFolder(ByVal baseFolder As String, ByVal target As String) As Boolean
        ' GetFullPath resolves ".." and relative parts. An empty base means the current directory.
        Dim fullBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder))
        ' The trailing separator stops sibling folders from matching. For example, base "C:\SR\"
        ' is not a prefix of "C:\SR2\x".
        If Not fullBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            fullBase &= Path.DirectorySeparatorChar.ToString()
        End If
        Dim fullTarget As String = Path.GetFullPath(target)
        ' The comparison ignores case. "C:\SR\..\Windows\x" resolves to "C:\Windows\x" and returns
        ' False. An invalid path makes GetFullPath throw, which the caller's per-record Try
        ' catches.
        Return fullTarget.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Sub tv_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles tvAll.DoubleClick, tvMyDocuments.DoubleClick, tvFavorites.DoubleClick

		Try

			Dim tv As TreeView = TryCast(sender, TreeView)

			' Level above 0 leaves out root nodes, and File.Exists limits this to files, not
			' folders. And evaluates both sides, so a missing selection throws and the exception
			' is ignored.
			If tv.SelectedNode.Level > 0 And File.Exists(tv.SelectedNode.Tag.ToString) Then
			    AddTreeNodeToSecureSend(tv.SelectedNode, lvSecureSend, iconList)
			End If

		Catch ex As Exception
		        	
        End Try

    End Sub
	
	Private Sub btnTransferReview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransferReview.Click
		SRD()
	End Sub
	
	Private Sub btnTransferMyData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransferMyData.Click
		
		' Blocks only when NoClick is exactly 1, while the handlers below go on only when it is
		' exactly 0.
		If NoClick = 1 Then
			MyMessageBox.ShowBox("You can not use this utility" & vbLf & "while a transfer is in progress")
		Else
			moveStorage.Start()
		End If
		
	End Sub

    Private Sub btnTransferWorking_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransferWorking.Click

        SWD()

    End Sub
	
	Private Sub btnTransferRetrieve_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransferRetrieve.Click
		
		RWD()
		
	End Sub
	
	Private Sub btnDesktopSplashtop_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDesktopSplashtop.Click

		Try
			'ensure splashtop is not running before starting it
			Dim localByName() As Process = Process.GetProcessesByName("SplashtopSOS")
			' Starts the remote-support program only if no process with that name is running. The
			' user id is placed between single quotes in its note argument.
			If localByName.Count = 0 Then
				RunThisWithArgs ("SplashtopSOS.exe","/s /i note='"+ gUser + "'" )
			End If
		Catch ex As Exception
        End Try
		
	End Sub
	
	Private Sub btnDesktopNetviewer_Click (ByVal sender As Object,ByVal e As EventArgs) Handles btnDesktopNetviewer.Click
        ' Starts the viewer client with the user id appended to its client-id argument.
        RunThisWithArgs("nvClient.exe", "/eist:clientid:"+ gUser)
	End Sub

	Private Sub btnInstallSplashPrinter_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles btnInstallSplashPrinter.Click
		RunThis("STPrinter.exe")
	End Sub
	
	Private Sub btnSupportTicket_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSupportTicket.Click
		' Opens the ticket page with the user id appended to the address.
		OpenWebPage ("https://clients.selrinix.example/ClientsAndFirms/Clients/OpenTicket/" & gUser)
	End Sub
	
	Private Sub btnSupportDiagsLogs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSupportDiagsLogs.Click
		Try
			' Each log is sent only if it exists, and each send waits for rsyncProcessing to clear
			' before the next step.
			If File.Exists (My.Application.Info.DirectoryPath & "\ClientTool.log") Then
				rsyncProcessing = true
				AxRAClient1.SendFile (My.Application.Info.DirectoryPath & "\ClientTool.log")
				Do While rsyncProcessing = True
					System.Windows.Forms.Application.DoEvents()
				Loop
			End If
			
			If File.Exists (My.Application.Info.DirectoryPath & "\sender.log") Then
				rsyncProcessing = true
				AxRAClient1.SendFile (My.Application.Info.DirectoryPath & "\sender.log")
				Do While rsyncProcessing = True
					System.Windows.Forms.Application.DoEvents()
				Loop
			End If
            PutInfoTxt("senddiags.txt")

            MyMessageBox.ShowBox("Diags and logs have been sent")
        Catch ex As Exception
            ' Any failure clears the flag, and the confirmation message is skipped.
            rsyncProcessing = False
        End Try
		
	End Sub
	
	
	Private Sub btnSupportTransferPort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSupportTransferPort.Click
		' TestPort takes host and port as strings. The message reports only pass or fail.
		if GlobalFunctions.TestPort ("rsync.selrinix.example","9000")=True Then
			MyMessageBox.ShowBox("Connectivity to Transfer service is successful")
		Else
			MyMessageBox.ShowBox("Connectivity to Transfer service FAILED contact support")
		End If
	End Sub
	
	Private Sub btnSupportHostingPort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSupportHostingPort.Click
		if GlobalFunctions.TestPort ("hosting2.selrinix.example","443")=True Then
			MyMessageBox.ShowBox("Connectivity to Hosting service is successful")
		Else
			MyMessageBox.ShowBox("Connectivity to Hosting service FAILED contact support")
		End If
	End Sub
	
	Private Sub btnSupportSecureSendPort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSupportSecureSendPort.Click
		If GlobalFunctions.TestPort ("ssapi.selrinix.example","443")=True Then
			MyMessageBox.ShowBox("Connectivity to Secure Send service is successful")
		Else
			MyMessageBox.ShowBox("Connectivity to Secure Send service FAILED contact support")
		End If
	End Sub
	
	Private Sub btnSupportSpeedTest_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSupportSpeedTest.Click
		OpenWebPage ("https://www.speedtest.net")
	End Sub
	
    Public Sub Reconfigure_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles btnReconfigure.Click

        If NoClick = 0 Then
            ' Setup may open only while no transfer is running, shown by NoClick being 0.
            frmSetupClient.ShowBox()
        Else
            MyMessageBox.ShowBox("You can not use this utility" & vbLf & "while a transfer is in progress")
        End If

    End Sub
	
    Public Sub SelectToolStripMenuItem_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles SelectToolStripMenuItem.Click

        '644 => The Select Transfer Files screen cannot be used when the utility is doing an outbound transfer.

        If NoClick = 0 Then
            selectFiles.Show()
        Else
            MyMessageBox.ShowBox("You can not use this utility" & vbLf & "while a transfer is in progress")
        End If

    End Sub

    Public Sub Storage_to_Archive_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles Storage_to_Archive.Click

        If NoClick = 0 Then
            ' Same NoClick guard as the other transfer utilities before the archive job starts.
            moveStorageToArchive.Start()
        Else
            MyMessageBox.ShowBox("You can not use this utility" & vbLf & "while a transfer is in progress")
        End If

    End Sub
	
    Public Sub TaskMgr_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles TaskMgr.Click
        GlobalFunctions.RunThis("taskmgr.exe")
    End Sub
	
    Public Sub Tool_Version_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles Tool_Version.Click
        ' Shows the two build stamps held in BuildDate and CompileDate.
        MyMessageBox.ShowBox("Build: " + BuildDate + vbLf + "Compile Date: " + CompileDate)
	End Sub	

    Public Sub Archive_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles Archive.Click

        If NoClick = 0 Then
            moveArchive.Start()
        Else
            MyMessageBox.ShowBox("You can not use this utility" & vbLf & "while a transfer is in progress")
        End If

    End Sub
	
    Public Sub Explore_Temp_Folder_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles Explore_Temp_Folder.Click

        ' Passes the folder path itself to RunThis.
        GlobalFunctions.RunThis(TempFolder)

    End Sub
	
    Public Sub Explore_Transfer_Folder_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles Explore_Transfer_Folder.Click

        GlobalFunctions.RunThis(gDirectory)

    End Sub
End Class
