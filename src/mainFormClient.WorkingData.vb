' Runs both directions of a client file transfer through the AxRAClient1 sync control. ClientFROM
' pulls files into gDirectory and ClientTO pushes them out. Each checks a per-user flag through
' TransferTool.RASAPIInteract, stages copies in backup folders, starts the transfer, then pumps
' messages until AxRAClient1_Progress clears the shared rsyncProcessing flag on stComplete. The
' Progress handler also sets rsyncError, BadPasswordOrLogin, TransferDisconnected and
' VerifyClosed, which the callers read afterwards to choose the message shown. PutInfoTxt waits on
' the same rsyncProcessing flag, so it is only called after a main transfer's wait loop has ended.
Imports System.Environment
Imports System.IO
Imports AxSyncClientLib


Partial Class mainFormClient
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Retrieval: needs gDirectory to exist and the FirmTo flag for gUser to be nonzero. It backs
    ''' up gDirectory into backup2, pulls into gDirectory, then updates the flags. Any exception
    ''' shows the current DisplayMessage, logs the error and sets rsyncError.
    ''' </summary>
    Public Sub ClientFROM()
        'SendOnly Batch

        Try
            Dim lclRASAPIInteract As TransferTool.RASAPIInteract = New TransferTool.RASAPIInteract

            'Kill Quickbooks
            Try
                ' Each running qbw32 process is killed and awaited so the files in gDirectory are
                ' not held open during the copy and pull. Failures here are swallowed and the
                ' retrieval carries on.
                Dim lclProcessList As System.Diagnostics.Process()
                lclProcessList = System.Diagnostics.Process.GetProcessesByName("qbw32")
                For Each lclProcess As System.Diagnostics.Process In lclProcessList
                    lclProcess.Kill()
                    lclProcess.WaitForExit()
                Next

            Catch ex As Exception
            End Try


            AddMessage(Message1)

            ' rsyncError is reset here because the Progress handler only ever sets it to True. A
            ' True left over from an earlier run would otherwise mark this run as failed.
            AxRAClient1.Password = gPassword
            rsyncError = False
            WriteFileLog("ClientFROM 1")

            ' A missing transfer folder stops the run with Message10 before any backup, transfer
            ' or flag change.
            If Not (System.IO.Directory.Exists(gDirectory)) Then
                AddMessage(Message10)
                Exit Sub
            End If

            'is this the right user? Otherwise we might get duplicate names for retrieved filed.
            If lclRASAPIInteract.GetFlag("FirmTo", gUser) = 0 Then
                ' Reached when the FirmTo flag is 0. Nothing is copied or transferred and no flag
                ' is changed.
                WriteFileLog("ClientFROM 2")
                AddMessage(Message7)
                Exit Sub
            End If

            ' DisplayMessage is what the outer Catch shows, so it is set before each stage:
            ' Message5 while backing up, Message4 during the transfer.
            DisplayMessage = Message5

            'Put a copy of all files in THE Gdirectory in gdirectory\backup2
            WriteFileLog("ClientFROM 3")
            ' backup2 is made writable before the copy and marked read-only again afterwards.
            GlobalFunctions.MakeFolder(gDirectory & "\backup2")
            GlobalFunctions.UnMarkReadOnly(gDirectory & "\backup2")

            GlobalFunctions.UnMarkReadOnly(gDirectory)
            'Take a copy of everything in the folder, to let the the rsync engine narrow down the deltas
            'MODIFIED to just work on QBWs
            If gFilesToSend = "QBWs only" Then
                ' In "QBWs only" mode only *.qbw files are copied; any other gFilesToSend value
                ' copies every file in the folder.
                GlobalFunctions.CopyFilesWithWildCard(gDirectory, gDirectory & "\backup2\", "*.qbw")
            Else
                GlobalFunctions.CopyFilesWithWildCard(gDirectory, gDirectory & "\backup2\", "*.*")
            End If
            GlobalFunctions.MarkReadOnly(gDirectory & "\backup2")

            DisplayMessage = Message4

            GlobalFunctions.UnMarkReadOnly(gDirectory)

            WriteFileLog("SyncDirectory = " & BackupDir)
            WriteFileLog("PullDirectory = " & gDirectory)

            ' For the pull, BackupDir is the sync directory while files are written into
            ' gDirectory. ClientTO uses gDirectory for both.
            AxRAClient1.SyncDirectory = BackupDir
            AxRAClient1.PullDirectory = gDirectory
            AxRAClient1.Pull("RWD")      'Recursively watches the Dir, only gets Qbs

            WriteFileLog("ClientFROM 4")

            ' The transfer runs asynchronously. DoEvents lets the Progress event fire, and only
            ' the stComplete case there sets rsyncProcessing to False. If stComplete never
            ' arrives, this loop does not end.
            rsyncProcessing = True
            While rsyncProcessing
                Application.DoEvents()
            End While

            ' Later checks override earlier ones, so VerifyClosed beats TransferDisconnected,
            ' which beats a bad login. For example, a bad password plus a dropped connection shows
            ' Message4; with no flag set, Message6 is shown.
            If rsyncError Then
                'sometimes we get lots and lots of errors, this will bypass the loop and just display the error message
                DisplayMessage = Message6

                If BadPasswordOrLogin = 1 Then
                    DisplayMessage = Message3
                    ' When the login failed and Caps Lock is on, Message3B replaces Message3.
                    If GlobalFunctions.IsCAPSOn() Then
                        DisplayMessage = Message3B
                    End If
                End If
                If TransferDisconnected = 1 Then
                    DisplayMessage = Message4
                End If
                If VerifyClosed = 1 Then
                    DisplayMessage = Message5
                End If
                ClearMessageBox()
                AddMessage(DisplayMessage)
                Exit Sub
            End If

            'UnMark Read-only so user can later archive files
            GlobalFunctions.UnMarkReadOnly(gDirectory)
            ' After a successful pull, the FirmSendOnly flag picks which flag is set to 1:
            ' FirmFrom when it is 1, otherwise ClientFrom. Both branches clear FirmTo, so a
            ' repeated ClientFROM stops at the FirmTo check.
            WriteFileLog("ClientFROM 5")

            'Set Flags
            If lclRASAPIInteract.GetFlag("FirmSendOnly", gUser) = 1 Then
                WriteFileLog("ClientFROM 6")
                'We are for SendOnly Batch
                lclRASAPIInteract.SetFlag("FirmFrom", gUser, 1)
                lclRASAPIInteract.SetFlag("FirmTo", gUser, 0)
                WriteFileLog("ClientFROM 7")

            Else
                WriteFileLog("ClientFROM 8")
                lclRASAPIInteract.SetFlag("ClientFrom", gUser, 1)
                lclRASAPIInteract.SetFlag("FirmTo", gUser, 0)
                WriteFileLog("ClientFROM 9")

            End If

            ' Sends clientinfo2.txt, which has no "Sending ... Data" line because PutInfoTxt
            ' writes that only for clientinfo.txt.
            PutInfoTxt("clientinfo2.txt")

            WriteFileLog("ClientFROM 10")

            ' Archives only when a backup .qbw is newer than the last ClientTo time.
            CheckForLiveFiles2()    'archive files moved from gDirectory to archive

            ClearMessageBox()
            AddMessage(Message9)

        Catch ex As Exception
            ' Err still holds the caught exception, so its number and description go to the log.
            AddMessage(DisplayMessage)
            WriteFileLog(CStr(Err.Number))
            WriteFileLog(Err.Description())
            rsyncError = True
        End Try

    End Sub

    ''' <summary>
    ''' Send: needs the ClientFrom flag, at least one matching file and no locks. It archives,
    ''' copies to BackupDir, pushes, then moves the sent files into BackupDir. It sets ClientTo=1
    ''' and ClientFrom=0 only if gDirectory ends with no matching files.
    ''' </summary>
    Public Sub ClientTO()

        Try
            Dim lclRASAPIInteract As TransferTool.RASAPIInteract = New TransferTool.RASAPIInteract
            ' Counts files in the top level of gDirectory only, using the same mode rule as the
            ' copies. It is counted again at the end to confirm everything was moved.
            Dim QbFiles As Integer

            'Kill Quickbooks
            Try
                Dim lclProcessList As System.Diagnostics.Process()
                lclProcessList = System.Diagnostics.Process.GetProcessesByName("qbw32")
                For Each lclProcess As System.Diagnostics.Process In lclProcessList
                    lclProcess.Kill()
                    lclProcess.WaitForExit()
                Next

            Catch ex As Exception
            End Try

            'MODIFIED for Quickbooks 2018
            ReviewOrWorking = "Working"
            ' ReviewOrWorking, set just above, is what PutInfoTxt prints as "Sending Working Data"
            ' in clientinfo.txt.
            AddMessage(Message1)

            AxRAClient1.Password = gPassword
            rsyncError = False

            WriteFileLog("ClientTO 1")

            If Not (System.IO.Directory.Exists(gDirectory)) Then
                AddMessage(Message10)
                Exit Sub
            End If

            'MODIFIED to only process qbs we don't send xml or other files
            If gFilesToSend = "QBWs only" Then
                QbFiles = System.IO.Directory.GetFiles(gDirectory, "*.qbw").Length
            Else
                QbFiles = System.IO.Directory.GetFiles(gDirectory).Length
            End If

            'Check for locks
            'MODIFIED to only check QBWs
            If gFilesToSend = "QBWs only" Then
                ' A True result from CheckFileLocks stops the send with Message5 before any file
                ' or flag is touched.
                If CheckFileLocks(gDirectory, "*.qbw") Then
                    AddMessage(Message5)
                    Exit Sub
                End If
            Else
                If CheckFileLocks(gDirectory, "*.*") Then
                    AddMessage(Message5)
                    Exit Sub
                End If
            End If

            WriteFileLog("ClientTO 2")

            ' ClientFROM's non-send-only branch sets this flag to 1, so in the shown code a send
            ' follows a retrieval.
            If lclRASAPIInteract.GetFlag("ClientFrom", gUser) = 0 Then
                AddMessage(Message7)
                Exit Sub

            End If

            WriteFileLog("ClientTO 3")

            ' With no matching files, Message8 is shown and nothing is archived, sent or flagged.
            If QbFiles = 0 Then
                AddMessage(Message8)
                Exit Sub

            Else
                ' After the newer-backup check, every .ptb and .qbb file is moved to ArchiveDir
                ' whatever the gFilesToSend mode.
                CheckForLiveFiles()     'archive files moved from gDirectory to archive
                MoveFilesWithWildCard(gDirectory, ArchiveDir, "*.ptb")
                MoveFilesWithWildCard(gDirectory, ArchiveDir, "*.qbb")
                WriteFileLog("ClientTO 4")

                ' clientinfo.txt is sent both before and after the backup copy, giving two folder
                ' snapshots.
                PutInfoTxt("clientinfo.txt")
                WriteFileLog("ClientTO 5")

                DisplayMessage = Message5
                AddMessage("Backing up the data")

                UnMarkReadOnly(BackupDir)
                UnMarkReadOnly(gDirectory)

                'MODIFIED to only process qbs we don't send xml or other files
                If gFilesToSend = "QBWs only" Then
                    ' The copy is skipped when NeedsCopyToBackupFolder returns False. A failed
                    ' copy ends the send with Message12 before the push, with no flag changed.
                    If NeedsCopyToBackupFolder("*.qbw") = True Then
                        If CopyFilesWithWildCard(gDirectory, BackupDir & "\", "*.qbw") = False Then
                            'Error on last file, usually qbw is the last file sent and it has a 0 byte file length
                            AddMessage(Message12)   'Continuing with retrieval
                            Exit Sub
                        End If
                    End If
                Else
                    If NeedsCopyToBackupFolder("*.*") = True Then
                        If CopyFilesWithWildCard(gDirectory, BackupDir & "\", "*.*") = False Then
                            'Error on last file, usually qbw is the last file sent and it has a 0 byte file length
                            AddMessage(Message12)   'Continuing with retrieval
                            Exit Sub
                        End If
                    End If
                End If

                MarkReadOnly(BackupDir)

                WriteFileLog("ClientTO 6")
                PutInfoTxt("clientinfo.txt")
                WriteFileLog("ClientTO 7")

                DisplayMessage = Message4

                'MODIFIED to fix a problem when the local folder is empty
                WriteFileLog("SyncDirectory = " & gDirectory)
                WriteFileLog("PullDirectory = " & gDirectory)

                ' Unlike the pull, gDirectory is both the sync and the pull directory here.
                AxRAClient1.SyncDirectory = gDirectory
                AxRAClient1.PullDirectory = gDirectory

                'MODIFIED on 5/7/15 to help preserve FIDs  in Accounting Desktop to QuickBooks files
                AxRAClient1.Push("SWD")
                WriteFileLog("ClientTO 8")

                ' Same wait as in ClientFROM: it ends only when Progress sees stComplete.
                rsyncProcessing = True
                While rsyncProcessing
                    Application.DoEvents()
                End While

                ' Same message priority as ClientFROM: VerifyClosed, then TransferDisconnected,
                ' then the login check.
                If rsyncError Then
                    'sometimes we get lots and lots of errors, this will bypass the loop and just display the error message
                    DisplayMessage = Message6

                    If BadPasswordOrLogin = 1 Then
                        DisplayMessage = Message3
                        If GlobalFunctions.IsCAPSOn() Then
                            DisplayMessage = Message3B
                        End If
                    End If
                    If TransferDisconnected = 1 Then
                        DisplayMessage = Message4
                    End If
                    If VerifyClosed = 1 Then
                        DisplayMessage = Message5
                    End If
                    ClearMessageBox()
                    AddMessage(DisplayMessage)
                    Exit Sub
                End If


                ' Message6 becomes the text shown if the moves below throw.
                DisplayMessage = Message6
                WriteFileLog("ClientTO 9")

                UnMarkReadOnly(gDirectory)
                UnMarkReadOnly(BackupDir)

                'MODIFIED to only process qbs we don't send xml or other files
                If gFilesToSend = "QBWs only" Then
                    ' Sent files leave gDirectory for BackupDir. In "*.*" mode every top-level
                    ' file moves.
                    MoveFilesWithWildCard(gDirectory, BackupDir, "*.qbw")
                Else
                    MoveFilesWithWildCard(gDirectory, BackupDir, "*.*")
                End If

                MarkReadOnly(BackupDir)

                'At this point everything is done and the only leftover files are the log/prefs that work all
                'time and we don't care about those unless there is a big problem.

                WriteFileLog("ClientTO 10")

                'MODIFIED to only process qbs we don't send xml or other files
                If gFilesToSend = "QBWs only" Then
                    QbFiles = System.IO.Directory.GetFiles(gDirectory, "*.qbw").Length
                Else
                    QbFiles = System.IO.Directory.GetFiles(gDirectory).Length
                End If

                ' Any matching file still in gDirectory means a move did not happen. The flags
                ' stay unchanged, so the send can be repeated.
                If QbFiles > 0 Then
                    AddMessage("ERROR: Files remain in folder" & Message0)
                    Exit Sub
                End If

                ' ClearsClientFrom, so a second ClientTO is refused at the ClientFrom check until
                ' ClientFROM runs again.
                lclRASAPIInteract.SetFlag("ClientTo", gUser, 1)
                lclRASAPIInteract.SetFlag("ClientFrom", gUser, 0)
                WriteFileLog("ClientTO 11")

                ClearMessageBox()
                AddMessage(Message9)

            End If

        Catch ex As Exception
            AddMessage(DisplayMessage)
            WriteFileLog(CStr(Err.Number))
            WriteFileLog(Err.Description())
            rsyncError = True
        End Try

    End Sub

    ''' <summary>
    ''' Writes a "Files in" header, one line per file and a blank line into the caller's stream. A
    ''' missing folder writes nothing, and errors are swallowed, so a listing can be cut short.
    ''' </summary>
    Private Sub PutFolderInfo(ByVal TheFolder As String, ByVal TheFolderName As String, ByRef StreamRef As System.IO.StreamWriter)
        Dim FileInfo As FileInfo
        Try
            If System.IO.Directory.Exists(TheFolder) Then
                StreamRef.WriteLine("Files in " & TheFolderName & ": ")

                'MODIFIED so it searches in Jrnlrow.dat folder first rather than qb.data folder
                'gDirectory is a QB.data folder so what if we have has filename\jrnlrow.dat\jrnlrow.dat????
                'This was meant to be a rare scenario but in the last July 2017 it happened and there is no Jrnlrow.dat in the qb.data folder

                If File.Exists(TheFolder & "\jrnlrow.dat") Then
                    FileInfo = New FileInfo(TheFolder & "\jrnlrow.dat")

                    StreamRef.WriteLine(FileInfo.Name & " " & FileInfo.Length & " " & FileInfo.LastWriteTime)

                Else
                    'examine filenames and write info about each one
                    Dim qbwFilePaths As String() = Nothing

                    'MODIFIED to only process qbs we don't send xml or other files
                    If gFilesToSend = "QBWs only" Then
                        qbwFilePaths = System.IO.Directory.GetFiles(TheFolder, "*.qbw")
                    Else
                        qbwFilePaths = System.IO.Directory.GetFiles(TheFolder)
                    End If


                    For Each strFilePath As String In qbwFilePaths
                        FileInfo = New FileInfo(strFilePath)

                        ' Each line holds the name, the length in bytes and the last write time,
                        ' separated by spaces.
                        StreamRef.WriteLine(FileInfo.Name & " " & FileInfo.Length & " " & FileInfo.LastWriteTime)

                    Next
                End If
                StreamRef.WriteLine()

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears DiagsHeader first so repeated PutInfoTxt calls do not pile up lines. Computer name,
    ''' user name and system root are read from the process environment.
    ''' </summary>
    Private Sub MakeDiagsHeader()
        DiagsHeader.Clear()
        DiagsHeader.Add("Build: " & BuildDate)
        DiagsHeader.Add("Compiled on " & CompileDate)
        DiagsHeader.Add("")
        DiagsHeader.Add("Date and Time:")
        DiagsHeader.Add(GetTheDate())
        DiagsHeader.Add(GetTheTime())
        DiagsHeader.Add("Computer Name: " & Environ("COMPUTERNAME"))
        DiagsHeader.Add("User Name: " & Environ("USERNAME"))
        DiagsHeader.Add("Windows Version: " & OSVersion.ToString)
        DiagsHeader.Add("OS Folder: " & Environ("SYSTEMROOT"))

        DiagsHeader.Add("Desktop Folder: " & gDesktopDir)
    End Sub

    ''' <summary>
    ''' Writes a diagnostics file named TextName in the application folder, sends it through
    ''' AxRAClient1, waits for stComplete, then deletes it. Every failure is swallowed, so a failed
    ''' send can leave the file in place.
    ''' </summary>
    Private Sub PutInfoTxt(ByRef TextName As String)
        Dim LocalPath As String
        Try
            LocalPath = My.Application.Info.DirectoryPath & "\" & TextName

            ' File.CreateText overwrites any earlier file of the same name, and the Using block
            ' closes it before SendFile reads it.
            Using LocalStreamWriter As StreamWriter = File.CreateText(LocalPath)
                MakeDiagsHeader()
                For Each Element As String In DiagsHeader
                    LocalStreamWriter.WriteLine(Element)
                Next

                LocalStreamWriter.WriteLine("")
                LocalStreamWriter.WriteLine("Transfer Folder: " & gDirectory)
                LocalStreamWriter.WriteLine("Tool Folder: " & My.Application.Info.DirectoryPath)
                LocalStreamWriter.WriteLine("Port: " & gPortNumber)
                LocalStreamWriter.WriteLine()
                LocalStreamWriter.WriteLine("Available space on Transfer Folder Drive: " & GetAvailableDriveSpace(gDirectory))
                LocalStreamWriter.WriteLine("Available space on Tool Folder Drive: " & GetAvailableDriveSpace(My.Application.Info.DirectoryPath))

                LocalStreamWriter.WriteLine()

                ' Only clientinfo.txt gets the Sending line, built from ReviewOrWorking.
                If TextName = "clientinfo.txt" Then
                    LocalStreamWriter.WriteLine("Sending " & ReviewOrWorking & " Data")
                    LocalStreamWriter.WriteLine()
                End If


                ' This line is added only when SendFromBackup is 1.
                If SendFromBackup = 1 Then
                    LocalStreamWriter.WriteLine("Sending from backup folder")
                    LocalStreamWriter.WriteLine()
                End If

                ' Five folders are listed in this fixed order; ones that do not exist are skipped
                ' by PutFolderInfo.
                PutFolderInfo(gDirectory, "Transfer Folder", LocalStreamWriter)
                PutFolderInfo(BackupDir, "Backup Folder", LocalStreamWriter)
                PutFolderInfo(gDirectory & "\backup2", "Retrieve Backup Folder", LocalStreamWriter)
                PutFolderInfo(StorageDir, "Storage Folder", LocalStreamWriter)
                PutFolderInfo(ArchiveDir, "Archive Folder", LocalStreamWriter)

            End Using

            AxRAClient1.SendFile(My.Application.Info.DirectoryPath & "\" & TextName)

            ' Sets the shared flag again, so this wait ends only on the stComplete for this file
            ' send.
            rsyncProcessing = True
            While rsyncProcessing
                Application.DoEvents()
            End While

            File.Delete(My.Application.Info.DirectoryPath & "\" & TextName)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Secure_Send_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        ' Starts RASClient.exe with gUser as the /i: argument and the password box text as the /p:
        ' argument.
        RunThisWithArgs("RASClient.exe", "/i:" & gUser & " /p:" & password.Text)
    End Sub

    ''' <summary>
    ''' For each file in gDirectory\backup that has a same-named file in gDirectory, compares last
    ''' write times. If any backup copy is newer by at least one whole hour, it archives. A missing
    ''' backup folder throws, and that is swallowed with no archive.
    ''' </summary>
    Public Sub CheckForLiveFiles()
        Try
            Dim intDiff As Object
            Dim datBranchFileTime As Date
            Dim datLiveFileTime As Date

            Dim FoundLiveFile As Object
            FoundLiveFile = 0

            Dim BackupFolder As String
            Dim BackupFiles As String()
            BackupFolder = gDirectory & "\backup"
            BackupFiles = Directory.GetFiles(BackupFolder)
            For Each BackupFilePath As String In BackupFiles
                Dim BackupLocalFile As String
                ' Drops the folder path and its separator to leave the bare name. For example,
                ' "C:\T\backup\a.qbw" with the 11-character folder "C:\T\backup" gives "a.qbw".
                BackupLocalFile = BackupFilePath.Substring(BackupFolder.Length + 1)

                If File.Exists(gDirectory & "\" & BackupLocalFile) Then
                    datBranchFileTime = File.GetLastWriteTime(BackupFilePath)
                    datLiveFileTime = File.GetLastWriteTime(gDirectory & "\" & BackupLocalFile)
                    ' DateDiff by hours gives the whole hours from the live time to the backup
                    ' time. A backup copy 40 minutes newer gives 0 and does not trigger archiving.
                    intDiff = DateDiff(DateInterval.Hour, datLiveFileTime, datBranchFileTime) 'X = older live file Y = newer branch file

                    If intDiff > 0 Then
                        FoundLiveFile = 1
                    End If

                End If
            Next

            ' Drives moveBackup's archive-all handler without showing the form, then closes it.
            If FoundLiveFile = 1 Then
                'archive existing files in the live file folder
                moveBackup.Visible = False
                moveBackup.Start()
                moveBackup.btnArchiveAll_Click(Nothing, New System.EventArgs())
                moveBackup.Close()
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Like CheckForLiveFiles, but it checks only .qbw files. It compares each backup copy's write
    ''' time with the last ClientTo time for gUser. RASAPIInteract is created outside the Try, so an
    ''' exception there reaches ClientFROM's Catch.
    ''' </summary>
    Public Sub CheckForLiveFiles2()
        Dim intDiff As Object
        Dim datBranchFileTime As Date

        Dim lclRASAPIInteract As TransferTool.RASAPIInteract = New TransferTool.RASAPIInteract

        Try
            Dim FoundLiveFile As Object
            FoundLiveFile = 0

            Dim CTsent As Date
            'get LDTD
            CTsent = lclRASAPIInteract.LastDateTimeofDirection("ClientTo", gUser)

            Dim BackupFolder As String
            Dim BackupFiles As String()
            BackupFolder = gDirectory & "\backup"
            BackupFiles = Directory.GetFiles(BackupFolder, "*.qbw")
            For Each BackupFilePath As String In BackupFiles
                Dim BackupLocalFile As String
                BackupLocalFile = BackupFilePath.Substring(BackupFolder.Length + 1)

                If File.Exists(gDirectory & "\" & BackupLocalFile) Then
                    datBranchFileTime = File.GetLastWriteTime(BackupFilePath)

                    ' Counts seconds, so a backup copy written even 5 seconds after the last send
                    ' gives 5 and triggers archiving.
                    intDiff = DateDiff(DateInterval.Second, CTsent, datBranchFileTime)

                    If intDiff > 0 Then
                        FoundLiveFile = 1
                    End If

                End If
            Next

            If FoundLiveFile = 1 Then
                'archive existing files in the live file folder

                moveBackup.Visible = False
                moveBackup.Start()
                moveBackup.btnArchiveAll_Click(Nothing, New System.EventArgs())
                moveBackup.Close()
            End If

        Catch ex As Exception

        End Try
    End Sub

    'MODIFIED for new SYNC, after pull or push
    Private Sub AxRAClient1_Progress(ByVal sender As System.Object, ByVal e As AxSyncClientLib._IRAClientEvents_ProgressEvent) Handles AxRAClient1.Progress
        ' Turns each sync event into log text, progress bar updates and the shared flags that the
        ' transfer callers read after their wait loops.
        Dim stateStr As String

        Select Case e.state
            Case SyncClientLib.State.stStart
                stateStr = "Start"
            Case SyncClientLib.State.stGenerating
                stateStr = "Generating"
            Case SyncClientLib.State.stSendingCopy
                stateStr = "SendingCopy"
            Case SyncClientLib.State.stSendingUpdates
                stateStr = "SendingUpdates"
            Case SyncClientLib.State.stUpdatesSent
                stateStr = "UpdatesSent"
            Case SyncClientLib.State.stReceiving
                stateStr = "Receiving"
            Case SyncClientLib.State.stWarning
                stateStr = "Warning"
            Case SyncClientLib.State.stError
                stateStr = "Error"
            Case SyncClientLib.State.stComplete
                stateStr = "Complete"
            Case Else
                stateStr = "Unknown state: " & e.state.ToString()
        End Select

        ' SendingCopy events are left out of the log.
        If stateStr = "SendingCopy" Then
            'I got tired of seeing this scroll by
        Else
            WriteFileLog(DateTime.Now.ToString() & " (" & stateStr & ") File: " & e.filename & " Message: " & e.progressMessage & " Bytes: " & e.bytesTransferred.ToString())
        End If

        If e.state = SyncClientLib.State.stComplete Then
            WriteFileLog("--------------- END ---------------")
            WriteFileLog("")
        End If


        ' totalBytes is treated as a file count here. It becomes the TotalProgressBar maximum and
        ' is shown as the total number of files, and each stUpdatesSent adds 1.
        If e.state = SyncClientLib.State.stGenerating Then
            If e.totalBytes > 0 Then
                TotalProgressBar.Maximum = e.totalBytes
                bWroteFile = False
            End If
            AddMessage("Total number of files = " & CStr(e.totalBytes))

            AddMessage(Message2)

        ElseIf e.state = SyncClientLib.State.stSendingCopy Then
            ' Per-file percent. For example, 512 of 2048 bytes gives 25. The guard avoids dividing
            ' by zero.
            If e.totalBytes > 0 Then FileProgressBar.Value = CInt(e.bytesTransferred / e.totalBytes * 100)

            If bWroteFile = False Then
                bWroteFile = True
            End If
        ElseIf e.state = SyncClientLib.State.stUpdatesSent Then
            ' moved this to state = 4 fires after file sent or received, but not after
            ' directory has been updated via boWOC
            ' since code for AllDone routine also moved to this state, prob never get to 
            ' directory routine?

            TotalProgressBar.Value += 1
            ' Each file completion clears the three diagnostic flags. rsyncError is not reset
            ' here, so an earlier error still counts as a failure.
            FileProgressBar.Value = 100
            bWroteFile = False
            BadPasswordOrLogin = 0
            TransferDisconnected = 0
            VerifyClosed = 0
        ElseIf e.state = SyncClientLib.State.stReceiving Then
            If e.totalBytes > 0 Then FileProgressBar.Value = CInt(e.bytesTransferred / e.totalBytes * 100)
            If bWroteFile = False Then
                bWroteFile = True
            End If
        ElseIf e.state = SyncClientLib.State.stError Then
            ' Errors are sorted by matching text in progressMessage, and several flags can be set
            ' by a single event.
            rsyncError = True
            If e.progressMessage = "The Username and/or Password is invalid." Then
                BadPasswordOrLogin = 1
            End If

            ' Any of these connection messages marks the transfer as disconnected, which selects
            ' Message4.
            If InStr(e.progressMessage, "Connect method failed") > 0 Or InStr(e.progressMessage, "The connection has been dropped") > 0 Or InStr(e.progressMessage, "The socket is not connected") > 0 Then
                TransferDisconnected = 1
            End If

            If InStr(e.progressMessage, "Error receiving file checksums. The virtual circuit was reset") > 0 Then
                TransferDisconnected = 1
            End If

            ' File-open failures set VerifyClosed, which selects Message5 and takes priority in
            ' the callers.
            If InStr(e.progressMessage, "Unable to open file for checksum creation") > 0 Then
                VerifyClosed = 1
            End If

            If InStr(e.progressMessage, "Error opening file for reading") > 0 Then
                VerifyClosed = 1
            End If

        ElseIf e.state = SyncClientLib.State.stComplete Then
            TotalProgressBar.Value = 0
            FileProgressBar.Value = 0
            ' Clearing rsyncProcessing is what releases the wait loops in ClientFROM, ClientTO and
            ' PutInfoTxt.
            rsyncProcessing = False
        End If
    End Sub

    ''' <summary>
    ''' Appends a timestamped line to ClientTool.log in the application folder. It opens and closes
    ''' file number 1 on each call, and any error is swallowed, so logging problems do not stop a
    ''' transfer.
    ''' </summary>
    Private Sub WriteFileLog(ByRef msg As String)
        Try
            FileOpen(1, My.Application.Info.DirectoryPath & "\ClientTool.log", OpenMode.Append)
            PrintLine(1, Now & " " & msg)
            FileClose(1)
        Catch ex As Exception
        End Try
    End Sub
End Class
