' Moves one user's data between the firm's local folders and a remote sync service through the
' AxRAClient1 control, with flags read and written through RASAPIInteract deciding which transfer
' is allowed. FirmFROM pulls data down: review data goes to the review folder when SendOnly is
' set, and working data goes to the work folder when ClientTo or FirmToOffice is set. After a
' working pull, FirmFROM copies the data to a backup and sets FirmFrom. FirmTO and FirmTO2 push
' the work folder to the client or the office and require FirmFrom, then move the folder into a
' backup and delete it. Each transfer starts a Pull or Push and pumps window messages until
' rsyncProcessing turns False, then reads rsyncError and the related fields set during that wait.
' PutFolderInfo and MakeDiagsHeader build diagnostic text.
Imports System.IO
Imports System.Security.Permissions
Imports System.Security.Principal
Imports Newtonsoft.Json

Partial Friend Class mainFormFirm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Retrieves data for gUser. Each failed check adds a message and returns early. The review and
    ''' work folders are untouched until the server flags allow a transfer. Any exception is caught,
    ''' its Err number and text are logged, and rsyncError is left True.
    ''' </summary>
    Public Sub FirmFROM()
        'Get updates from client to firm
        Try
            Dim SyncSource As String

            ' These are 0/1 switches. reviewData chooses the review path over the working path,
            ' and fromOffice chooses which backup subfolder receives the copy of the working data.
            Dim reviewData As Integer
            Dim fromOffice As Integer

            Dim aAPI As New RASAPIInteract

            AddMessage(Message1)

            ' Credentials are set on the control before any check, and each transfer method sets
            ' them again from gUser and gPassword.
            AxRAClient1.Username = gUser
            AxRAClient1.Password = gPassword

            ' Cleared so that an error from an earlier run cannot fail this one. Before the check
            ' after the pull, only code run during the DoEvents wait can set it True again.
            rsyncError = False
            WriteFileLog("FirmFROM 1")

            'Are we setup
            If Not Directory.Exists(RASFolder) Then
                MyMessageBox.ShowBox("RAS Folder Does Not Exist")
                AddMessage("RAS Folder Does Not Exist")
                Exit Sub
            End If

            ' The temp folder is emptied first. The check below then stops the run if .qbw, .dat
            ' or .qdf files survived the delete.
            DeleteFilesWithWildCard(TempFolder, "*.*")
            'Check temp folder has no data in it
            If Directory.Exists(TempFolder) Then
                Dim dataFiles() As String
                dataFiles = GetFilesMultipleExt(TempFolder, "*.qbw|*.dat|*.qdf")
                If dataFiles.Length > 0 Then
                    AddMessage("ERROR: Temp folder needs to be cleared" & Message0)
                    Exit Sub
                End If
            End If

            reviewData = 0
            fromOffice = 0

            ' SendOnly outranks the other two flags. When it is 1, only review data is pulled in
            ' this run, and any pending working data is reported afterwards.
            If aAPI.GetFlag("SendOnly", gUser) = 1 Then
                WriteFileLog("FirmFROM 2")
                reviewData = 1
            Else
                ' errorInFROM starts at 1 and either flag clears it. ClientTo is tested first, so
                ' when both flags are 1, fromOffice stays 0 and the copy goes to the fromclient
                ' backup.
                Dim errorInFROM As Integer
                errorInFROM = 1

                If aAPI.GetFlag("ClientTo", gUser) = 1 Then
                    WriteFileLog("FirmFROM 3")
                    errorInFROM = 0
                ElseIf aAPI.GetFlag("FirmToOffice", gUser) = 1 Then
                    WriteFileLog("FirmFROM 4")
                    errorInFROM = 0
                    fromOffice = 1
                End If

                WriteFileLog("FirmFROM 5")

                If errorInFROM <> 0 Then
                    AddMessage(Message7)
                    Exit Sub
                End If
            End If

            'All data is wiped out after this point

            DisplayMessage = Message4

            ' firminfo.txt is written both before the transfer and again at the end of a
            ' successful run.
            PutFirmInfoTxt("firminfo.txt")

            WriteFileLog("FirmFROM 6")

            Dim DFolder As String

            If reviewData = 1 Then
                AddMessage("Receiving Review Data")

                'Create and clear the review folder

                MakeFolder(gReviewDirectory & "\" & gUser)

                AddMessage("Downloading to " & gReviewDirectory & "\" & gUser)

                UnMarkReadOnly(gReviewDirectory & "\" & gUser)
                DeleteFilesWithWildCard(gReviewDirectory & "\" & gUser, "*.TLG")
                SyncSource = "FRRD"

                ' ChooseSyncFolder supplies the sync directory, while the pull target is the
                ' user's review folder.
                DFolder = ChooseSyncFolder()

                WriteFileLog("SyncDirectory = " & DFolder)

                WriteFileLog("PullDirectory = " & gReviewDirectory & "\" & gUser)

                AxRAClient1.SyncDirectory = DFolder
                AxRAClient1.PullDirectory = gReviewDirectory & "\" & gUser
                AxRAClient1.Pull(SyncSource)

                WriteFileLog("FirmFROM 7")

                ' The loop keeps the form responsive and holds this method here until code run
                ' from DoEvents sets rsyncProcessing to False. The outcome is then read from
                ' rsyncError.
                rsyncProcessing = True
                While rsyncProcessing
                    System.Windows.Forms.Application.DoEvents()
                End While

                ' Message6 is the default, and each later check overrides the earlier ones. For
                ' example, BadPasswordOrLogin = 1 with IsCAPSOn True gives Message3B. If
                ' VerifyClosed is also 1, the message shown is Message5.
                If rsyncError = True Then
                    DisplayMessage = Message6
                    If BadPasswordOrLogin = 1 Then
                        DisplayMessage = Message3
                        If IsCAPSOn() Then DisplayMessage = Message3B
                    End If
                    If TransferDisconnected = 1 Then DisplayMessage = Message4
                    If VerifyClosed = 1 Then DisplayMessage = Message5

                    AddMessage(DisplayMessage)
                    Exit Sub
                End If

                UnMarkReadOnly(gReviewDirectory & "\" & gUser)
            Else
                'Are work folders clear
                If Directory.Exists(gDirectory & "\" & gUser) Then
                    Dim dataFiles() As String
                    dataFiles = GetFilesMultipleExt(gDirectory & "\" & gUser, "*.qbw|*.dat|*.qdf")
                    If dataFiles.Length > 0 Then
                        AddMessage("WARNING: A work folder exists" & Message0)
                        Exit Sub
                    End If
                End If

                AddMessage("Receiving Working Data")

                AddMessage("Downloading to " & gDirectory & "\" & gUser)

                MakeFolder(gDirectory & "\" & gUser)

                UnMarkReadOnly(gDirectory & "\" & gUser)
                UnMarkReadOnly(gBackupDirectory & "\" & gUser & "\fromclient\")

                'Check for already moved live files
                CheckForLiveFiles(gBackupDirectory & "\" & gUser & "\fromclient\", "FirmTo")

                WriteFileLog("FirmFROM 8")

                DFolder = ChooseSyncFolder()

                WriteFileLog("FirmFROM 9")

                WriteFileLog("SyncDirectory = " & DFolder)

                WriteFileLog("PullDirectory = " & gDirectory & "\" & gUser)

                SyncSource = "FRWD"
                AxRAClient1.SyncDirectory = DFolder
                AxRAClient1.PullDirectory = gDirectory & "\" & gUser
                AxRAClient1.Pull(SyncSource)

                WriteFileLog("FirmFROM 10")

                rsyncProcessing = True
                While rsyncProcessing
                    System.Windows.Forms.Application.DoEvents()
                End While

                If rsyncError = True Then
                    DisplayMessage = Message6
                    If BadPasswordOrLogin = 1 Then
                        DisplayMessage = Message3
                        If IsCAPSOn() Then DisplayMessage = Message3B
                    End If
                    If TransferDisconnected = 1 Then DisplayMessage = Message4
                    If VerifyClosed = 1 Then DisplayMessage = Message5

                    AddMessage(DisplayMessage)
                    Exit Sub
                End If

                UnMarkReadOnly(gDirectory & "\" & gUser)
            End If

            If reviewData = 1 Then
                WriteFileLog("FirmFROM 11")

                ' SendOnly is cleared only after a successful review pull, because every failure
                ' exits above.
                aAPI.SetFlag("SendOnly", gUser, 0)

                ' If working data is also waiting, the user is asked to retrieve again. That next
                ' run sees SendOnly at 0 and takes the working path.
                If aAPI.GetFlag("ClientTo", gUser) = 1 Then
                    MyMessageBox.ShowBox("Working Data available" & vbLf & "Please click Retrieve again")
                ElseIf aAPI.GetFlag("FirmToOffice", gUser) = 1 Then
                    MyMessageBox.ShowBox("Working Data available" & vbLf & "Please click Retrieve again")
                End If

                ' The work folder goes only when it holds no data files, so working data that
                ' was not sent yet is kept.
                If Directory.Exists(gDirectory & "\" & gUser) AndAlso GetFilesMultipleExt(gDirectory & "\" & gUser, "*.qbw|*.dat|*.qdf").Length = 0 Then DeleteFolder(gDirectory & "\" & gUser)

                WriteFileLog("FirmFROM 12")

            Else
                WriteFileLog("FirmFROM 13")

                ' The backup folders are built before the copy so that the fromclient and
                ' fromoffice targets exist.
                buildBackupDirs(gUser)

                WriteFileLog("FirmFROM 14")

                ' fromOffice is 1 only when FirmToOffice was set. That data goes to the fromoffice
                ' backup; client data goes to fromclient.
                If fromOffice = 0 Then
                    CopyFilesWithWildCard(gDirectory & "\" & gUser, gBackupDirectory & "\" & gUser & "\fromclient\", "*.*")
                Else
                    CopyFilesWithWildCard(gDirectory & "\" & gUser, gBackupDirectory & "\" & gUser & "\fromoffice\", "*.*")
                End If

                WriteFileLog("FirmFROM 15")

                ' FirmFrom = 1 is what FirmTO and FirmTO2 require before sending. Both incoming
                ' flags are cleared, so the next retrieve stops with Message7 until one of them is
                ' set again.
                aAPI.SetFlag("FirmFrom", gUser, 1)
                aAPI.SetFlag("ClientTo", gUser, 0)
                aAPI.SetFlag("FirmToOffice", gUser, 0)

                WriteFileLog("FirmFROM 16")
            End If

            WriteFileLog("FirmFROM 17")

            PutFirmInfoTxt("firminfo.txt")

            AddMessage(Message9)

            RefreshcbSends()
        Catch ex As Exception
            ' The message shown is whatever DisplayMessage held last. After the flag checks, that
            ' is Message4.
            AddMessage(DisplayMessage)
            WriteFileLog(CStr(Err.Number))
            WriteFileLog(Err.Description)
            rsyncError = True
        End Try
    End Sub

    ''' <summary>
    ''' Sends gUser's work folder to the client with the FSTC source. On success it sets FirmTo,
    ''' moves the folder into the toclient backup and removes it. Errors are handled as in FirmFROM.
    ''' </summary>
    Public Sub FirmTO()
        'Send updates from firm to client
        Try
            Dim SyncSource As String

            Dim aAPI As RASAPIInteract

            AddMessage(Message1)

            AxRAClient1.Username = gUser
            AxRAClient1.Password = gPassword

            rsyncError = False
            WriteFileLog("FirmTO 1")

            If Not Directory.Exists(RASFolder) Then
                MyMessageBox.ShowBox("RAS Folder Does Not Exist")
                AddMessage("RAS Folder Does Not Exist")
                Exit Sub
            End If

            If Not Directory.Exists(gDirectory & "\" & gUser) Then
                AddMessage(Message10)
                Exit Sub
            End If

            WriteFileLog("FirmTO 2")

            ' The removals and moves here come before the empty check. A folder that held only
            ' these kinds of files therefore ends with Message8.
            DeleteFilesWithWildCard(gDirectory & "\" & gUser, "*.nd")
            DeleteFilesWithWildCard(gDirectory & "\" & gUser, "*.DSN")
            DeleteFilesWithWildCard(gDirectory & "\" & gUser, "*.TLG")


            'Move all *.ptb and .qbb files to backup\user\toclient folder
            MoveFilesWithWildCard(gDirectory & "\" & gUser, gBackupDirectory & "\" & gUser & "\toclient", "*.ptb")
            MoveFilesWithWildCard(gDirectory & "\" & gUser, gBackupDirectory & "\" & gUser & "\toclient", "*.qbb")

            'Is work folder empty now
            If Directory.GetFiles(gDirectory & "\" & gUser).Length = 0 Then
                AddMessage(Message8)
                Exit Sub
            End If

            'Are files open on work folder - or has file name changes
            If CheckFileLocks(gDirectory & "\" & gUser, "*.*") Then
                AddMessage(Message11)
                Exit Sub
            End If


            'No errors at this point. Now backup everything


            AddMessage("Backing up the data")

            buildBackupDirs(gUser)

            UnMarkReadOnly(gDirectory & "\" & gUser)
            UnMarkReadOnly(gBackupDirectory & "\" & gUser & "\toclient\")

            'Check for already moved live files
            CheckForLiveFiles(gBackupDirectory & "\" & gUser & "\toclient\", "FirmTo")

            WriteFileLog("FirmTO 3")

            aAPI = New RASAPIInteract
            ' FirmFrom must be 1, which a successful FirmFROM sets. The cleanup, file moves and
            ' read-only changes above have already run when this check fails.
            If aAPI.GetFlag("FirmFrom", gUser) = 0 Then
                AddMessage(Message7)
                Exit Sub
            End If

            WriteFileLog("FirmTO 4")

            PutFirmInfoTxt("firminfo2.txt")

            WriteFileLog("FirmTO 5")

            ' Set before the push so that an exception during the transfer reports Message4.
            DisplayMessage = Message4

            SyncSource = "FSTC"
            WriteFileLog("SyncDirectory = " & gDirectory & "\" & gUser)
            WriteFileLog("PullDirectory = " & gDirectory & "\" & gUser)

            AxRAClient1.SyncDirectory = gDirectory & "\" & gUser
            AxRAClient1.PullDirectory = gDirectory & "\" & gUser
            AxRAClient1.Push(SyncSource)

            WriteFileLog("FirmTO 6")

            rsyncProcessing = True
            While rsyncProcessing
                System.Windows.Forms.Application.DoEvents()
            End While

            If rsyncError = True Then
                DisplayMessage = Message6
                If BadPasswordOrLogin = 1 Then
                    DisplayMessage = Message3
                    If IsCAPSOn() Then DisplayMessage = Message3B
                End If
                If TransferDisconnected = 1 Then DisplayMessage = Message4
                If VerifyClosed = 1 Then DisplayMessage = Message5

                AddMessage(DisplayMessage)
                Exit Sub
            End If

            ' After a successful push, Message6 becomes the message that any exception in the
            ' moves below will report.
            DisplayMessage = Message6

            WriteFileLog("FirmTO 7")

            ' Clearing FirmFrom means another send needs another retrieve. When FirmSendOnly is 1,
            ' FirmFrom is put back to 1, so a further send is accepted without a retrieve.
            aAPI.SetFlag("FirmTo", gUser, 1)
            aAPI.SetFlag("FirmFrom", gUser, 0)

            If aAPI.GetFlag("FirmSendOnly", gUser) = 1 Then
                WriteFileLog("ClientFROM FSO")
                aAPI.SetFlag("FirmFrom", gUser, 1)
            End If


            WriteFileLog("FirmTO 8")

            ' If the move fails, the run stops with Message12 before DeleteFolder, and the work
            ' folder stays where it is.
            If Not MoveFolderWithSubfolders(gDirectory & "\" & gUser, gBackupDirectory & "\" & gUser & "\toclient\") Then
                AddMessage(Message12)
                Exit Sub
            End If

            WriteFileLog("FirmTO 9")

            DeleteFolder(gDirectory & "\" & gUser)

            WriteFileLog("FirmTO 10")

            ' Each round waits myDelay(3) while data files remain. It stops when the folder is
            ' gone or has no .qbw, .dat or .qdf files, and it warns and gives up when files
            ' still remain on the tenth round.
            If Directory.Exists(gDirectory & "\" & gUser) Then
                ' filecount starts at 99 so the body runs at least once. If a .qbw file remains
                ' through every round, myDelay(3) runs ten times and round ten warns and exits. If
                ' the files are gone by round 4, filecount becomes 0 and Message9 follows.
                Dim TooLong As Integer = 0
                Dim filecount As Integer = 99
                While filecount > 0
                    If Directory.Exists(gDirectory & "\" & gUser) Then
                        Dim dataFiles() As String
                        dataFiles = GetFilesMultipleExt(gDirectory & "\" & gUser, "*.qbw|*.dat|*.qdf")
                        filecount = dataFiles.Length
                        If filecount > 0 Then myDelay(3)
                        TooLong += 1
                        If TooLong = 10 AndAlso filecount > 0 Then
                            AddMessage("WARNING: A work folder exists" & Message0)
                            Exit Sub
                        End If
                    Else
                        filecount = 0
                    End If
                End While
            End If

            AddMessage(Message9)

        Catch ex As Exception
            AddMessage(DisplayMessage)
            WriteFileLog(CStr(Err.Number))
            WriteFileLog(Err.Description)
            rsyncError = True
        End Try
    End Sub

    ''' <summary>
    ''' Creates the user's backup root and then its toclient, fromoffice, fromclient and tooffice
    ''' subfolders. Any exception ends the sequence silently, so the folders after the failing one
    ''' are not made by this call.
    ''' </summary>
    Public Sub buildBackupDirs(user As String)
        Try
            MakeFolder(gBackupDirectory & "\" & user)
            MakeFolder(gBackupDirectory & "\" & user & "\toclient")
            MakeFolder(gBackupDirectory & "\" & user & "\fromoffice")
            MakeFolder(gBackupDirectory & "\" & user & "\fromclient")
            MakeFolder(gBackupDirectory & "\" & user & "\tooffice")
        Catch ex As Exception
            'Do Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as FirmTO, but pushes with the FSTO source and moves the folder into
    ''' the tooffice backup. It sets FirmToOffice instead of FirmTo, ignores FirmSendOnly, writes no
    ''' step markers to the log, and opens a web page for gUser after success.
    ''' </summary>
    Public Sub FirmTO2()
        'Send updates from firm to office
        Try
            Dim SyncSource As String

            Dim aAPI As RASAPIInteract

            AddMessage(Message1)

            AxRAClient1.Username = gUser
            AxRAClient1.Password = gPassword

            rsyncError = False

            'Does RAS folder exist
            If Not Directory.Exists(RASFolder) Then
                MyMessageBox.ShowBox("RAS Folder Does Not Exist")
                AddMessage("RAS Folder Does Not Exist")
                Exit Sub
            End If

            'Is there a works folder
            If Not Directory.Exists(gDirectory & "\" & gUser) Then
                AddMessage(Message10)
                Exit Sub
            End If

            'Work Folder Exists so remove any *.nd, *.TLG, *.DSN files

            DeleteFilesWithWildCard(gDirectory & "\" & gUser, "*.nd")
            DeleteFilesWithWildCard(gDirectory & "\" & gUser, "*.DSN")
            DeleteFilesWithWildCard(gDirectory & "\" & gUser, "*.TLG")


            'Move all *.ptb and .qbb files to backup\user\toclient folder
            MoveFilesWithWildCard(gDirectory & "\" & gUser, gBackupDirectory & "\" & gUser & "\toclient", "*.ptb")
            MoveFilesWithWildCard(gDirectory & "\" & gUser, gBackupDirectory & "\" & gUser & "\toclient", "*.qbb")

            'Is work folder empty now
            If Directory.GetFiles(gDirectory & "\" & gUser).Length = 0 Then
                AddMessage(Message8)
                Exit Sub
            End If

            'Are files open on work folder - or has file name changes
            If CheckFileLocks(gDirectory & "\" & gUser, "*.*") Then
                AddMessage(Message11)
                Exit Sub
            End If


            'No errors at this point. Now backup everything


            AddMessage("Backing up the data")

            buildBackupDirs(gUser)

            UnMarkReadOnly(gDirectory & "\" & gUser)
            UnMarkReadOnly(gBackupDirectory & "\" & gUser & "\tooffice\")

            ' As in FirmTO, this check runs only after the cleanup and file moves above.
            aAPI = New RASAPIInteract
            If aAPI.GetFlag("FirmFrom", gUser) = 0 Then
                AddMessage(Message7)
                Exit Sub
            End If

            PutFirmInfoTxt("firminfo2.txt")

            DisplayMessage = Message4

            SyncSource = "FSTO"
            WriteFileLog("SyncDirectory = " & gDirectory & "\" & gUser)
            WriteFileLog("PullDirectory = " & gDirectory & "\" & gUser)

            AxRAClient1.SyncDirectory = gDirectory & "\" & gUser
            AxRAClient1.PullDirectory = gDirectory & "\" & gUser
            AxRAClient1.Push(SyncSource)

            rsyncProcessing = True
            While rsyncProcessing
                System.Windows.Forms.Application.DoEvents()
            End While

            If rsyncError = True Then
                DisplayMessage = Message6
                If BadPasswordOrLogin = 1 Then
                    DisplayMessage = Message3
                    If IsCAPSOn() Then DisplayMessage = Message3B
                End If
                If TransferDisconnected = 1 Then DisplayMessage = Message4
                If VerifyClosed = 1 Then DisplayMessage = Message5

                AddMessage(DisplayMessage)
                Exit Sub
            End If

            DisplayMessage = Message6

            ' FirmFROM reads FirmToOffice on the next retrieve. It then sets fromOffice and backs the
            ' data up to fromoffice.
            aAPI.SetFlag("FirmToOffice", gUser, 1)
            aAPI.SetFlag("FirmFrom", gUser, 0)

            ' A failed move stops the run with Message12 and leaves the work folder in place.
            If Not MoveFolderWithSubfolders(gDirectory & "\" & gUser, gBackupDirectory & "\" & gUser & "\tooffice\") Then
                AddMessage(Message12)
                Exit Sub
            End If

            DeleteFolder(gDirectory & "\" & gUser)

            ' This uses the same bounded wait as FirmTO: up to ten rounds of myDelay(3) while data
            ' files remain, then a warning and exit.
            If Directory.Exists(gDirectory & "\" & gUser) Then
                Dim TooLong As Integer = 0
                Dim filecount As Integer = 99
                While filecount > 0
                    If Directory.Exists(gDirectory & "\" & gUser) Then
                        Dim dataFiles() As String
                        dataFiles = GetFilesMultipleExt(gDirectory & "\" & gUser, "*.qbw|*.dat|*.qdf")
                        filecount = dataFiles.Length
                        If filecount > 0 Then myDelay(3)
                        TooLong += 1
                        If TooLong = 10 AndAlso filecount > 0 Then
                            AddMessage("WARNING: A work folder exists" & Message0)
                            Exit Sub
                        End If
                    Else
                        filecount = 0
                    End If
                End While
            End If

            AddMessage(Message9)

            ' The page is opened only when the wait loop ended with no data files left. Its
            ' address ends with gUser.
            OpenWebPage("https://firms.example/ClientsAndFirms/Firms/Emails/SendToOfficeEmail/" & gUser)

        Catch ex As Exception
            AddMessage(DisplayMessage)
            WriteFileLog(CStr(Err.Number))
            WriteFileLog(Err.Description)
            rsyncError = True
        End Try
    End Sub


    ''' <summary>
    ''' Writes a "Files in" heading, then one line per file with name, size in bytes and last write
    ''' time, then a blank line. A missing folder writes nothing. When jrnlrow.dat exists, only that
    ''' file is listed, whatever gFilesToSend holds. Otherwise gFilesToSend equal to "QBWs only"
    ''' limits the list to *.qbw files, and any other value lists all top-level files. Exceptions
    ''' are swallowed, so a partial listing can stay in the caller's stream, which is neither
    ''' flushed nor closed here.
    ''' </summary>
    Private Sub PutFolderInfo(TheFolder As String, TheFolderName As String, ByRef StreamRef As StreamWriter)
        Try
            If Directory.Exists(TheFolder) Then
                StreamRef.WriteLine("Files in " & TheFolderName & ": ")

                Dim f As System.IO.FileInfo
                If File.Exists(TheFolder & "\jrnlrow.dat") Then
                    f = New System.IO.FileInfo(TheFolder & "\jrnlrow.dat")
                    StreamRef.WriteLine(f.Name & " " & f.Length & " " & f.LastWriteTime)
                Else
                    Dim filePaths() As String
                    If gFilesToSend = "QBWs only" Then
                        filePaths = Directory.GetFiles(TheFolder, "*.qbw")
                    Else
                        filePaths = Directory.GetFiles(TheFolder)
                    End If
                    For Each filePath As String In filePaths
                        f = New System.IO.FileInfo(filePath)
                        StreamRef.WriteLine(f.Name & " " & f.Length & " " & f.LastWriteTime)
                    Next
                End If

                StreamRef.WriteLine()
            End If
        Catch ex As Exception
            'Do Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds DiagsHeader from scratch. Clear runs first so that repeated calls do not append a
    ''' second header. Environ returns an empty string for an unset variable, leaving only the label
    ''' on that line.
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
        DiagsHeader.Add("Windows Version: " & Environment.OSVersion.ToString)
        DiagsHeader.Add("OS Folder: " & Environ("SYSTEMROOT"))
        DiagsHeader.Add("Desktop Folder: " & gDesktopDir)

    End Sub

End Class
