' Runs a form that moves files between this machine's work and review folders and a remote server
' through the AxRAClient1 sync control, and offers support shortcuts around it. Retrieve and Send
' copy the typed password into gPassword, raise the shared NoClick flag and call FirmFROM or
' FirmTO. These read and write per-user flags through RASAPIInteract to decide what may move,
' point the control at the right folders, start a Pull or Push, and spin on DoEvents until
' rsyncProcessing drops. The Progress handler clears that flag on stateSyncComplete and records
' rsyncError and the error-cause flags that the transfer methods turn into a message. Before and
' after each transfer, PutFirmInfoTxt uploads a status report through the same control, and
' WriteFileLog appends a trace to RemoteTool.log, which Send_Log can upload.
Option Strict Off
Option Explicit On
Imports System.IO

Friend Class mainFormRemote
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set True once a file's bytes start arriving or sending, and back to False on stateGenerating
    ''' and stateUpdatesSent; nothing else in this form reads it.
    ''' </summary>
    Dim bWroteFile As Boolean = False

    ''' <summary>
    ''' Sets the connection and default folder settings on the sync control. SyncDirectory and
    ''' PullDirectory here are only defaults, because FirmFROM and FirmTO set both again before
    ''' every transfer.
    ''' </summary>
    Private Sub UpdateRAClient()

        ' If any assignment throws, the settings after it are skipped, and the user gets the one
        ' generic message.
        Try
            AxRAClient1.ServerName = "rsync.syncservice.example"
            AxRAClient1.ServerPort = CInt(gPortNumber)
            AxRAClient1.CertificateName = "SyncService"
            AxRAClient1.Username = gUser
            AxRAClient1.BlockSize = 5000
            AxRAClient1.Algorithm = SyncClientLib.StrongAlgorithm.strongAlgorithm_MD4_MD5
            AxRAClient1.ReceiveTimeout = 600000

            AxRAClient1.SyncDirectory = "C:\Accounting Data"
            AxRAClient1.PullDirectory = "C:\Accounting Data"
            AxRAClient1.ArchiveName = "archive.zip"
            AxRAClient1.FileFilters = "*"
            ' The same filter test is used for the file counts in FirmTO and the listings in
            ' PutFolderInfo, so the control and those checks agree on which files count.
            If gFilesToSend = "QBWs only" Then
                AxRAClient1.FileFilters = "*.qbw"
            End If

            AxRAClient1.Recurse = False

        Catch ex As Exception
            MyMessageBox.ShowBox("Error with rsync library registration")
        End Try

    End Sub

    ''' <summary>
    ''' A missing gDirectory is only reported in the status box. Loading continues, and the control
    ''' is still configured.
    ''' </summary>
    Private Sub mainFormRemote_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        If gFilesToSend = "QBWs only" Then
            AxRAClient1.FileFilters = "*.qbw"
        End If

        If Not Directory.Exists(gDirectory) Then
            Call AddMessage("RAS Folder Does Not Exist")
        End If

        Call UpdateRAClient()

    End Sub

    ''' <summary>
    ''' Appends rather than replaces, so one transfer's messages build up in order until
    ''' ClearMessageBox runs at the next Retrieve or Send.
    ''' </summary>
    Public Sub AddMessage(ByRef messageText As Object)
        statusBox.Text = statusBox.Text & messageText & vbCrLf
        ' Forces a repaint straight away, so each line shows while the caller is still busy with
        ' work that has not yet returned to the message loop.
        statusBox.Refresh()
    End Sub

    Public Sub ClearMessageBox()
        statusBox.Text = ""
        statusBox.Refresh()
    End Sub

    Public Sub Explore_RAS_Folders_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Explore_RAS_Folders.Click
        Call RunThis(gDirectory)
    End Sub

    Public Sub Explore_Temp_Folder_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Explore_Temp_Folder.Click
        ' Opens a FileSyncClient folder under the user's TEMP environment folder.
        Call RunThis(Environ("TEMP") & "\FileSyncClient")
    End Sub

    Private Sub mainFormRemote_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed


    End Sub

    ''' <summary>
    ''' Runs FirmFROM on the UI thread. Its wait loops call DoEvents, so other buttons can be
    ''' clicked mid-transfer, and NoClick is what turns those clicks away.
    ''' </summary>
    Private Sub btnRetrieve_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnRetrieve.Click

        If password.Text = "" Then
            MyMessageBox.ShowBox("Please enter a password")
            Exit Sub
        End If
        ' NoClick = 1 means a Retrieve, Send or log upload is already running on this same thread
        ' through DoEvents.
        If NoClick = 1 Then
            MyMessageBox.ShowBox("You can not use this button" & vbLf & "while a transfer is in progress")
            Exit Sub
        End If
        Call ClearMessageBox()
        gPassword = password.Text
        NoClick = 1
        FirmFROM()
        ' FirmFROM catches its own exceptions, so this reset is reached even when the transfer
        ' fails.
        NoClick = 0

    End Sub

    Public Sub Internet_Speed_Test_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Internet_Speed_Test.Click
        OpenWebPage("http://www.speedtest.net")
    End Sub

    Public Sub Login_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Login.Click
        OpenWebPage("https://clients.syncservice.example/ClientsAndFirms/Clients/LoginPage/" & gUser)
    End Sub

    Private Sub Internet_Speed_Tests_Click()
        OpenWebPage("http://www.syncservice.example/speedtests")
    End Sub

    Public Sub NV_Client_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NV_Client.Click
        Call RunThis("nvClient.exe")
    End Sub

    Private Sub OST_Button_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles OST_Button.Click
        OpenWebPage("https://clients.syncservice.example/ClientsAndFirms/Clients/OpenTicket/" & gUser)
    End Sub

    ''' <summary>
    ''' Mirrors btnRetrieve_Click but runs FirmTO. Both share NoClick, so only one transfer of
    ''' either kind can run at a time.
    ''' </summary>
    Private Sub btnSend_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSend.Click

        If password.Text = "" Then
            MyMessageBox.ShowBox("Please enter a password")
            Exit Sub
        End If
        If NoClick = 1 Then
            MyMessageBox.ShowBox("You can not use this button" & vbLf & "while a transfer is in progress")
            Exit Sub
        End If
        Call ClearMessageBox()
        gPassword = password.Text
        NoClick = 1
        FirmTO()
        NoClick = 0

    End Sub

    ''' <summary>
    ''' Picks the local folder the control compares against when pulling working data. It returns
    ''' the fromclient backup folder only when a .qbw or .dat file there is strictly newer, in whole
    ''' days, than every such file in ReviewDir. Otherwise it returns the user's subfolder of
    ''' gReviewDirectory. For example, a review file 2 days old and a fromclient file 1 day old give
    ''' fromclient, while 2 and 2 keep the review subfolder.
    ''' </summary>
    Private Function ChooseSyncFolder()

        ' Files 1000 or more days old cannot lower this starting bar, so they never pick a folder.
        Dim minDays As Object = 1000
        Dim minFolder As Object = ReviewDir

        Try

            Dim fileDate As Date
            Dim today As Date
            Dim days As Object
            today = Date.Today
            ' This overrides the ReviewDir value given at declaration, so the default result is
            ' the per-user subfolder.
            minFolder = gReviewDirectory & "\" & gUser

            ' The review scan only lowers minDays and never sets minFolder, so it acts as the bar
            ' the fromclient files must beat.
            If Directory.Exists(ReviewDir) Then

                Dim arrfiles() As String = GetFilesMultipleExt(ReviewDir, "*.qbw|*.dat")
                For Each oneFile As String In arrfiles
                    fileDate = File.GetLastWriteTime(oneFile)
                    ' DateDiff counts calendar-day boundaries, so a file written late yesterday
                    ' counts as 1 day old.
                    days = DateDiff(DateInterval.Day, fileDate, today)
                    If days < minDays Then
                        minDays = days
                    End If
                Next

            End If

            If Directory.Exists(BackupDir & "\fromclient\") Then

                Dim arrfiles() As String = GetFilesMultipleExt(BackupDir & "\fromclient\", "*.qbw|*.dat")
                For Each oneFile As String In arrfiles
                    fileDate = File.GetLastWriteTime(oneFile)
                    days = DateDiff(DateInterval.Day, fileDate, today)
                    If days < minDays Then
                        minDays = days
                        minFolder = BackupDir & "\fromclient\"
                    End If
                Next

            End If

            ChooseSyncFolder = minFolder

        Catch ex As Exception
            ' Any failure while scanning falls back to the same per-user review subfolder as the
            ' default.
            ChooseSyncFolder = gReviewDirectory & "\" & gUser
        End Try

    End Function

    ''' <summary>
    ''' Pulls data from the server and updates the server-side flags. SendOnly = 1 means a
    ''' review-only pull into ReviewDir. Otherwise a working-data pull into WorkDir is allowed only
    ''' when ClientTo = 1. After a working pull, the files are copied into BackupDir\fromclient,
    ''' FirmFrom is set and ClientTo is cleared, which is the state FirmTO requires before it will
    ''' push.
    ''' </summary>
    Public Sub FirmFROM()
        Try

            Dim dbi As New RASAPIInteract
            Call AddMessage(Message1)
            Call WriteFileLog("FirmFROM 1")

            AxRAClient1.Password = gPassword
            ' Cleared before the transfer starts, because the Progress handler only ever sets it
            ' to True.
            rsyncError = False
            Call WriteFileLog("FirmFROM 2")
            'check for review flag
            Dim reviewFlag As Object = 0
            Dim noWorkingData As Object = 0
            Call WriteFileLog("FirmFROM 3")
            ' The review check comes first. When SendOnly is set, ClientTo is not looked at until
            ' after the review pull.
            If dbi.GetFlag("SendOnly", gUser) = 1 Then
                Call WriteFileLog("FirmFROM 4")
                reviewFlag = 1
            Else
                'check to see if  ClientTo is 1
                noWorkingData = 1
                ' ClientTo=1 means working data is waiting. noWorkingData stays 1 and stops the
                ' retrieve when it is not.
                If dbi.GetFlag("ClientTo", gUser) = 1 Then
                    Call WriteFileLog("FirmFROM 5")
                    noWorkingData = 0
                End If

                If noWorkingData Then
                    'Quick get fired from them
                    Call AddMessage(Message7)
                    Exit Sub
                End If
            End If

            ' If an exception escapes from this point on, the Catch block shows this message.
            DisplayMessage = Message4

            ' Uploads a status report before the transfer starts. Any failure inside is ignored,
            ' so the pull still runs.
            Call PutFirmInfoTxt("firminfo.txt")

            If reviewFlag Then  'this has to be first

                Call AddMessage("Receiving Review Data")
                Call AddMessage("Downloading to " & ReviewDir)
                ' Read-only marks are cleared before the pull, and again after it, so the control
                ' can write over files and the user can open the results.
                UnMarkReadOnly(ReviewDir)

                Call WriteFileLog("SyncDirectory = " & ReviewDir)
                Call WriteFileLog("PullDirectory = " & ReviewDir)
                AxRAClient1.SyncDirectory = ReviewDir
                AxRAClient1.PullDirectory = ReviewDir

                ' Must be raised before Pull starts, so a completion event that fires during the
                ' call is not lost by setting the flag after it.
                rsyncProcessing = True
                AxRAClient1.Pull("FRRD")

                ' DoEvents keeps the form painting and lets the Progress event reach this thread.
                ' The loop ends only when that handler sees stateSyncComplete and clears the flag.
                Do While rsyncProcessing = True
                    System.Windows.Forms.Application.DoEvents()
                Loop

                ' The cause checks run in order and each one overwrites the last. A closed-file
                ' cause beats a disconnect, which beats a bad login, which beats the generic
                ' message.
                If rsyncError = True Then
                    DisplayMessage = Message6
                    If BadPasswordOrLogin = 1 Then
                        DisplayMessage = Message3
                        If IsCAPSOn() Then
                            DisplayMessage = Message3B
                        End If
                    End If
                    If TransferDisconnected = 1 Then
                        DisplayMessage = Message4

                    End If
                    If VerifyClosed = 1 Then
                        DisplayMessage = Message5
                    End If
                    Call AddMessage(DisplayMessage)
                    Exit Sub
                End If

                UnMarkReadOnly(ReviewDir)

            Else

                Call AddMessage("Receiving Working Data")
                Call AddMessage("Downloading to " & WorkDir)
                UnMarkReadOnly(WorkDir)

                Dim synchFolder As Object
                ' Working data is pulled into WorkDir, while the comparison folder comes from
                ' ChooseSyncFolder, so the newest local copy can serve as the sync base.
                synchFolder = ChooseSyncFolder()

                Call WriteFileLog("SyncDirectory = " & synchFolder)
                Call WriteFileLog("PullDirectory = " & WorkDir)
                AxRAClient1.SyncDirectory = synchFolder
                AxRAClient1.PullDirectory = WorkDir

                rsyncProcessing = True
                AxRAClient1.Pull("FRWD")

                Do While rsyncProcessing = True
                    System.Windows.Forms.Application.DoEvents()
                Loop

                If rsyncError = True Then
                    DisplayMessage = Message6
                    If BadPasswordOrLogin = 1 Then
                        DisplayMessage = Message3
                        If IsCAPSOn() Then
                            DisplayMessage = Message3B
                        End If
                    End If
                    If TransferDisconnected = 1 Then
                        DisplayMessage = Message4

                    End If
                    If VerifyClosed = 1 Then
                        DisplayMessage = Message5
                    End If
                    Call AddMessage(DisplayMessage)
                    Exit Sub
                End If

                UnMarkReadOnly(WorkDir)

            End If

            Call WriteFileLog("FirmFROM 6")

            ' After a review pull, SendOnly is cleared. If working data is also waiting, the user
            ' is asked to Retrieve again, which will then take the working branch.
            If reviewFlag Then
                Call WriteFileLog("FirmFROM 7")
                dbi.SetFlag("SendOnly", gUser, 0)
                Call WriteFileLog("FirmFROM 8")
                'check to see if ClientTo is 1
                If dbi.GetFlag("ClientTo", gUser) = 1 Then
                    MyMessageBox.ShowBox("Working Data available" & vbLf & "Please click Retrieve again")
                End If
                Call WriteFileLog("FirmFROM 9")
            Else
                Call WriteFileLog("FirmFROM 10")
                ' Keeps a copy of what was just pulled. ChooseSyncFolder later weighs these files
                ' against the review folder.
                Call CopyFilesWithWildCard(WorkDir, BackupDir & "\fromclient", "*.*")
                Call WriteFileLog("FirmFROM 11")
                ' FirmFrom = 1 allows the next FirmTO; ClientTo = 0 stops another working pull
                ' until the flag is set to 1 again.
                dbi.SetFlag("FirmFrom", gUser, 1)
                dbi.SetFlag("ClientTo", gUser, 0)
                Call WriteFileLog("FirmFROM 12")
            End If

            Call WriteFileLog("FirmFROM 13")
            ' A second report, written after the transfer, so the folder listings show the
            ' post-transfer state.
            Call PutFirmInfoTxt("firminfo.txt")

            Call AddMessage(Message9)

        Catch ex As Exception
            ' Shows whichever message was last stored in DisplayMessage. Err carries the
            ' exception's number and text for the log.
            Call AddMessage(DisplayMessage)
            Call WriteFileLog(CStr(Err.Number))
            Call WriteFileLog(Err.Description)
            rsyncError = True

        End Try

    End Sub

    ''' <summary>
    ''' Pushes WorkDir to the server, then empties it into BackupDir\toclient. It refuses when the
    ''' work folder is missing or has no matching files, and when FirmFrom is 0, which means no
    ''' working retrieve has completed since the last send. On success it sets FirmTo = 1 and
    ''' FirmFrom = 0.
    ''' </summary>
    Public Sub FirmTO()
        Try

            Dim dbi As New RASAPIInteract
            Try
                Dim qbwProcesses() As Process
                ' Ends every running process named qbw32 and waits for each to exit before the
                ' push. Any failure here is ignored and the send goes on.
                qbwProcesses = Process.GetProcessesByName("qbw32")
                For Each qbwProcess As Process In qbwProcesses
                    'Wait for the process to terminate.
                    qbwProcess.Kill()
                    qbwProcess.WaitForExit()
                Next qbwProcess
            Catch exx As Exception

            End Try

            Call AddMessage(Message1)

            AxRAClient1.Password = gPassword
            rsyncError = False
            Call WriteFileLog("FirmTo1")

            If Not Directory.Exists(WorkDir) Then
                Call AddMessage(Message8)
                Exit Sub
            End If
            ' Counts with the same filter the control uses, so "QBWs only" with only non-.qbw
            ' files counts zero and stops here.
            Dim numFiles As Integer = 0
            If gFilesToSend = "QBWs only" Then
                numFiles = Directory.GetFiles(WorkDir, "*.qbw").Length
            Else
                numFiles = Directory.GetFiles(WorkDir).Length
            End If

            If numFiles = 0 Then
                Call AddMessage(Message8)
                Exit Sub
            End If

            Call WriteFileLog("FirmTo2")
            'check for review flag
            If dbi.GetFlag("FirmFrom", gUser) = 0 Then
                'Quick get fired from them
                Call AddMessage(Message7)
                Exit Sub
            End If

            Call WriteFileLog("FirmTo3")

            ' Uses a different report name from FirmFROM's firminfo.txt.
            Call PutFirmInfoTxt("firminfo2.txt")

            Call WriteFileLog("FirmTo4")

            ' BackupDir\toclient is unmarked as well, because the move below writes into it.
            UnMarkReadOnly(WorkDir)
            UnMarkReadOnly(BackupDir & "\toclient\")
            DisplayMessage = Message4
            Call WriteFileLog("SyncDirectory = " & WorkDir)
            Call WriteFileLog("PullDirectory = " & WorkDir)
            AxRAClient1.SyncDirectory = WorkDir
            AxRAClient1.PullDirectory = WorkDir

            rsyncProcessing = True
            ' The flag was raised first for the same reason as in FirmFROM, and the wait loop
            ' below works the same way.
            AxRAClient1.Push("FSTC")

            Call WriteFileLog("FirmTo5")

            Do While rsyncProcessing = True
                System.Windows.Forms.Application.DoEvents()
            Loop

            ' The same cause ordering as in FirmFROM picks the message shown.
            If rsyncError = True Then
                DisplayMessage = Message6
                If BadPasswordOrLogin = 1 Then
                    DisplayMessage = Message3
                    If IsCAPSOn() Then
                        DisplayMessage = Message3B
                    End If
                End If
                If TransferDisconnected = 1 Then
                    DisplayMessage = Message4

                End If
                If VerifyClosed = 1 Then
                    DisplayMessage = Message5
                End If
                Call AddMessage(DisplayMessage)
                Exit Sub
            End If

            ' From here on, an exception in the move or the clean-up reports this message.
            DisplayMessage = Message6

            'the upload file will not go to this, it will get replaced on TO
            Call WriteFileLog("FirmTo6")
            ' Runs only after a successful push. If the move fails, the server flags are left
            ' unchanged.
            If Not MoveFolderWithSubfolders(WorkDir, BackupDir & "\toclient\") Then
                Call AddMessage(Message12)
                Exit Sub
            End If
            'this is now a safeguard to make sure the work folder is empty
            'repeat this again until contents are clean
            numFiles = Directory.GetFiles(WorkDir, "*.qbw").Length
            ' Rechecks for leftover .qbw files about every three seconds, for ten passes at most.
            ' If the folder itself has vanished, that counts as empty. If files remain after the
            ' tenth pass, the flags are left unchanged.
            If numFiles > 0 Then
                Dim myCount As Integer = 0
                Do While numFiles > 0
                    If Directory.Exists(WorkDir) Then
                        numFiles = Directory.GetFiles(WorkDir, "*.qbw").Length
                        If numFiles > 0 Then
                            myDelay(3) 'give it three seconds
                        End If

                        myCount += 1
                        If myCount = 10 Then
                            Call AddMessage("ERROR: Files still exist in work folder" & Message0)
                            Exit Sub
                        End If

                    Else
                        numFiles = 0 'get out of loop
                    End If
                Loop
            End If

            Call WriteFileLog("FirmTo7")
            ' The flags change only after the push, the move and the empty check have all passed.
            dbi.SetFlag("FirmTo", gUser, 1)
            dbi.SetFlag("FirmFrom", gUser, 0)
            Call WriteFileLog("FirmTo8")
            Call AddMessage(Message9)

        Catch ex As Exception
            ' An exception before DisplayMessage is first set shows whatever value an earlier run
            ' left in it.
            Call AddMessage(DisplayMessage)
            Call WriteFileLog(CStr(Err.Number))
            Call WriteFileLog(Err.Description)
            rsyncError = True
        End Try

    End Sub

    ''' <summary>
    ''' The setup dialog is refused while any transfer or log upload holds NoClick.
    ''' </summary>
    Public Sub Reconfigure_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Reconfigure.Click
        If NoClick = 0 Then
            frmSetupRemote.ShowBox()
        Else
            MyMessageBox.ShowBox("You can not use this utility" & vbLf & "while a transfer is in progress")
        End If
    End Sub

    Public Sub Review_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Review.Click
        MyMessageBox.ShowBox("These files are only for Review" & vbLf & "Do not make any changes")
        openfileReviewDir.Start()
    End Sub

    Public Sub Send_Log_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Send_Log.Click

        ' The log goes through the same control and wait flag as Retrieve and Send, so it is refused
        ' while one of them runs, and they are refused while it runs.
        If NoClick = 1 Then
            MyMessageBox.ShowBox("You can not use this utility" & vbLf & "while a transfer is in progress")
            Exit Sub
        End If
        ' Raised before the upload and lowered after the Try block, so the flag is cleared even
        ' when the send throws.
        NoClick = 1
        Try
            If File.Exists(My.Application.Info.DirectoryPath & "\RemoteTool.log") Then
                rsyncProcessing = True
                ' Nothing is sent when the log does not exist, yet the confirmation box is still
                ' shown.
                AxRAClient1.SendFile(My.Application.Info.DirectoryPath & "\RemoteTool.log")
                Do While rsyncProcessing = True
                    System.Windows.Forms.Application.DoEvents()
                Loop
            End If

            MyMessageBox.ShowBox("Logs have been sent")

        Catch ex As Exception
            ' Drops the wait flag so a later transfer does not start with it still raised from
            ' this upload.
            rsyncProcessing = False
        End Try
        NoClick = 0

    End Sub

    Public Sub Splash_Client_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Splash_Client.Click
        ' Strips single and double quotes from gUser so it cannot end the quoted note argument
        ' early.
        Call RunThisWithArgs("SplashtopSOS.exe", "/s /i note='" & Replace(Replace(gUser, "'", ""), """", "") & "'")
    End Sub

    Public Sub TaskMgr_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TaskMgr.Click
        Call RunThis("taskmgr.exe")
    End Sub

    Public Sub Test_Hosting_Port_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Test_Hosting_Port.Click
        ' Each test button passes a fixed host and port to TestPort and reports only whether it
        ' could be reached.
        If TestPort("hosting.syncservice.example", "10003") Then
            MyMessageBox.ShowBox("Tool can reach Hosting port")
        Else
            MyMessageBox.ShowBox("Tool CAN NOT reach Hosting port")
        End If
    End Sub

    Public Sub Test_NV_Port_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Test_NV_Port.Click
        If TestPort("netviewer1.syncservice.example", "8088") Then
            MyMessageBox.ShowBox("Tool can reach Netviewer port")
        Else
            MyMessageBox.ShowBox("Tool CAN NOT reach Netviewer port")
        End If
    End Sub

    Public Sub Test_Transfer_Port_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Test_Transfer_Port.Click
        If TestPort("rsync.syncservice.example", "9000") Then
            MyMessageBox.ShowBox("Tool can reach Transfer port")
        Else
            MyMessageBox.ShowBox("Tool CAN NOT reach Transfer port")
        End If
    End Sub

    Public Sub Tool_Version_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Tool_Version.Click
        MyMessageBox.ShowBox("Build: " & BuildDate & vbLf & "Compile Date: " & CompileDate)
    End Sub

    ''' <summary>
    ''' Writes one folder's listing into the status report. When jrnlrow.dat is present, only that
    ''' file is listed; otherwise the files are listed with the same filter as the transfer. A
    ''' missing folder writes nothing, and errors are ignored so one bad folder does not end the
    ''' report.
    ''' </summary>
    Private Sub PutFolderInfo(ByVal TheFolder As String, ByVal TheFolderName As String, ByRef StreamRef As System.IO.StreamWriter)

        Try
            If Directory.Exists(TheFolder) Then
                StreamRef.WriteLine("Files in " & TheFolderName & ": ")
                If File.Exists(TheFolder & "\" & "jrnlrow.dat") Then
                    Dim oFileInfo = New FileInfo(TheFolder & "\" & "jrnlrow.dat")
                    StreamRef.WriteLine(oFileInfo.Name & " " & oFileInfo.Length & " " & oFileInfo.LastWriteTime)
                Else
                    Dim arrFiles() As String
                    If gFilesToSend = "QBWs only" Then
                        arrFiles = Directory.GetFiles(TheFolder, "*.qbw")
                    Else
                        arrFiles = Directory.GetFiles(TheFolder)
                    End If

                    Dim strFilePath As String
                    For Each strFilePath In arrFiles
                        Dim oFileInfo2 = New FileInfo(strFilePath)
                        StreamRef.WriteLine(oFileInfo2.Name & " " & oFileInfo2.Length & " " & oFileInfo2.LastWriteTime)
                    Next strFilePath
                End If
                ' The blank line keeps each folder's block apart in the report.
                StreamRef.WriteLine()
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds a text report of build details, machine and folder settings, free space and folder
    ''' listings in the tool folder. It then uploads it through the sync control, waits for
    ''' completion and deletes it. Any failure is ignored, so a report problem never stops the
    ''' transfer around it.
    ''' </summary>
    Private Sub PutFirmInfoTxt(ByRef TextName As String)

        Try
            Dim writeFileString As String = My.Application.Info.DirectoryPath & "\" & TextName
            ' The Using block closes the writer before SendFile, so the whole report is on disk
            ' when it is uploaded.
            Using sw As StreamWriter = File.CreateText(writeFileString)
                sw.WriteLine("Build: " & BuildDate)
                sw.WriteLine("Compiled on " & CompileDate)
                sw.WriteLine()
                sw.WriteLine("Date and Time:")
                sw.WriteLine(GetTheDate())
                sw.WriteLine(GetTheTime())
                sw.WriteLine("Computer Name: " & Environ("COMPUTERNAME"))
                sw.WriteLine("User Name: " & Environ("USERNAME"))
                sw.WriteLine("Backup Folder: " & BackupDir)
                sw.WriteLine("Review Folder: " & ReviewDir)
                sw.WriteLine("Work Folder: " & WorkDir)
                sw.WriteLine("Tool Folder: " & My.Application.Info.DirectoryPath)
                sw.WriteLine("OS Folder: " & Environ("SYSTEMROOT"))
                sw.WriteLine("Desktop Folder: " & gDesktopDir)
                sw.WriteLine("Windows Version: " & Environment.OSVersion.ToString())
                sw.WriteLine("Port: " & gPortNumber)
                sw.WriteLine()
                sw.WriteLine("Available space on Transfer Folder Drive: " & GetAvailableDriveSpace(gDirectory))
                sw.WriteLine("Available space on Tool Folder Drive: " & GetAvailableDriveSpace(My.Application.Info.DirectoryPath))
                sw.WriteLine()
                'working files
                PutFolderInfo(WorkDir, "Working Folder", sw)
                PutFolderInfo(ReviewDir, "Review Folder", sw)
                PutFolderInfo(BackupDir & "\fromclient", "FromClient Backup Folder", sw)
                PutFolderInfo(BackupDir & "\toclient", "ToClient Backup Folder", sw)

            End Using

            ' This wait uses the same flag as the transfers, so the report upload has finished
            ' before the caller starts its own Pull or Push.
            rsyncProcessing = True
            AxRAClient1.SendFile(My.Application.Info.DirectoryPath & "\" & TextName)
            Do While rsyncProcessing = True
                System.Windows.Forms.Application.DoEvents()
            Loop
            File.Delete(My.Application.Info.DirectoryPath & "\" & TextName)

        Catch ex As Exception

        End Try

    End Sub

    Public Sub UpdateToolStripMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UpdateToolStripMenuItem.Click
        OpenWebPage("http://www.syncservice.example/downloadfiles/SyncSecondarySetup.exe")
    End Sub


    Public Sub Working_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Working.Click
        MyMessageBox.ShowBox("Do not update files from a previous version")
        openfileTransferDir.Start()
    End Sub


    ''' <summary>
    ''' Handles every event from the sync control. It logs each state, drives the two progress bars,
    ''' records error causes for the transfer methods, and clears rsyncProcessing on completion,
    ''' which releases every wait loop in this form.
    ''' </summary>
    Private Sub AxRAClient1_Progress(ByVal sender As Object, ByVal e As AxSyncClientLib._IRAClientEvents_ProgressEvent) Handles AxRAClient1.Progress
        Dim state As String
        Select Case e.state
            Case SyncClientLib.State.stateSyncComplete
                state = "Complete"
            Case SyncClientLib.State.stateSyncError
                state = "Error"
            Case SyncClientLib.State.stateGenerating
                state = "Generating"
            Case SyncClientLib.State.stateReceiving
                state = "Receiving"
            Case SyncClientLib.State.stateSendingCopy
                state = "SendingCopy"
            Case SyncClientLib.State.stateSendingUpdates
                state = "SendingUpdates"
            Case SyncClientLib.State.stateSyncStart
                state = "Start"
            Case SyncClientLib.State.stateUpdatesSent
                state = "UpdatesSent"
            Case SyncClientLib.State.stateWarning
                state = "Warning"
            Case Else
                state = "Unknown state: " & e.state.ToString
        End Select

        ' SendingCopy events are not written to the log; all other states, including unknown ones,
        ' are.
        If state <> "SendingCopy" Then
            WriteFileLog(DateTime.Now.ToString & " (" & state & ") " & _
                  "File: " & e.filename & " " & _
                  "Message: " & e.progressMessage & " " & _
                  "Bytes: " & e.bytesTransferred.ToString)
        End If

        If e.state = SyncClientLib.State.stateSyncComplete Then
            WriteFileLog("--------------- END ---------------")
            WriteFileLog("")
        End If

        ' ProgressBar1 counts files. Generating sets its maximum from totalBytes, which is also
        ' shown as the file total, and each stateUpdatesSent adds one.
        If e.state = SyncClientLib.State.stateGenerating Then
            If e.totalBytes > 0 Then
                ProgressBar1.Maximum = e.totalBytes
                bWroteFile = False
            End If
            Call AddMessage("Total number of files = " & e.totalBytes)
            Call AddMessage(Message2)
        ElseIf e.state = SyncClientLib.State.stateSendingCopy Then
            ' Per-file percentage: for example, 2500 of 10000 bytes gives 25. An empty file (0 bytes
            ' in all) leaves the bar as it is.
            If e.totalBytes > 0 Then
                ProgressBar2.Value = (e.bytesTransferred / e.totalBytes) * 100
            End If
            If bWroteFile = False Then
                bWroteFile = True
            End If
        ElseIf e.state = SyncClientLib.State.stateUpdatesSent Then
            ' Finishing a file also clears the three error-cause flags, so only a failure after
            ' the last finished file affects the message chosen.
            ProgressBar1.Value = ProgressBar1.Value + 1
            ProgressBar2.Value = 100
            bWroteFile = False
            BadPasswordOrLogin = 0
            TransferDisconnected = 0
            VerifyClosed = 0
        ElseIf e.state = SyncClientLib.State.stateReceiving Then
            If e.totalBytes > 0 Then
                ProgressBar2.Value = (e.bytesTransferred / e.totalBytes) * 100
            End If
            If bWroteFile = False Then
                bWroteFile = True
            End If

        ElseIf e.state = SyncClientLib.State.stateSyncError Then

            ' Sets the general error flag plus whichever cause flags match the error text. Those
            ' texts are compared exactly as the control reports them, so changed wording would
            ' leave only the generic message.
            rsyncError = True

            If e.progressMessage = "The Username and/or Password is invalid." Then
                BadPasswordOrLogin = 1
            End If

            'record
            If InStr(e.progressMessage, "Connect method failed") > 0 Or _
               InStr(e.progressMessage, "The connection has been dropped") > 0 Or _
               InStr(e.progressMessage, "The socket is not connected") > 0 Then
                TransferDisconnected = 1
            End If
            If InStr(e.progressMessage, "Error receiving file checksums. The virtual circuit was reset") > 0 Then
                TransferDisconnected = 1
            End If
            If InStr(e.progressMessage, "Unable to open file for checksum creation") > 0 Then
                VerifyClosed = 1
            End If
            If InStr(e.progressMessage, "Error opening file for reading") > 0 Then
                VerifyClosed = 1
            End If
        ElseIf e.state = SyncClientLib.State.stateSyncComplete Then
            ' Resets both bars and then drops the flag the wait loops poll. This is the only exit
            ' from those loops apart from Send_Log's Catch.
            ProgressBar1.Value = 0
            ProgressBar2.Value = 0
            rsyncProcessing = False
        End If

    End Sub

    ''' <summary>
    ''' Appends one timestamped line to RemoteTool.log, which is the same file Send_Log uploads. It
    ''' uses fixed file number 1, and any error is ignored so logging cannot break a transfer.
    ''' </summary>
    Private Sub WriteFileLog(ByRef msg As String)
        Try
            FileOpen(1, My.Application.Info.DirectoryPath & "\RemoteTool.log", OpenMode.Append)
            Try
                PrintLine(1, Now & " " & msg)
            Finally
                ' Closing in Finally frees file number 1 even when the write fails, so the next
                ' call can open it again.
                FileClose(1)
            End Try
        Catch ex As Exception

        End Try
    End Sub

End Class
