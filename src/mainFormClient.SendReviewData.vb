' Runs the form's "send review data" path: it configures the sync control, prepares the window on
' load, and pushes the client's accounting folder to the server. The SRD, RWD and SWD entry points
' each check for a password and the shared NoClick guard, then store gPassword. SRD raises NoClick
' around SendDataOnly, and FormClosing refuses to close while NoClick is 1. SendDataOnly stops
' running processes, checks files and server flags, and backs the folder up. It then pushes from
' either the live or the backup folder and waits on rsyncProcessing. Error flags become one final
' status message, and on success it sets server flags.
Option Strict Off
Option Explicit On


Partial Friend Class mainFormClient
    Inherits System.Windows.Forms.Form

    Private WithEvents btnSelect As System.Windows.Forms.Button
    Private WithEvents groupBoxSS2 As System.Windows.Forms.Panel
    Private WithEvents groupBoxSS1 As System.Windows.Forms.Panel
    Private WithEvents tvAll As System.Windows.Forms.TreeView
    Private WithEvents gbReconfigure As System.Windows.Forms.Panel
    Private WithEvents txtReconfigure As System.Windows.Forms.Label
    Private WithEvents btnReconfigure As System.Windows.Forms.Button
    ''' <summary>
    ''' These progress controls are Public, unlike most of the others, so code outside this class
    ''' can drive them during a transfer.
    ''' </summary>
    Public WithEvents FileProgressBar As System.Windows.Forms.ProgressBar
    Public WithEvents lblFileProgress As System.Windows.Forms.Label
    Private WithEvents imgList32x32 As System.Windows.Forms.ImageList
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents btnSecureRetrieve As System.Windows.Forms.Button
    Public WithEvents btnOpenLeftSide As System.Windows.Forms.Button
    Private WithEvents btnMyDocuments As System.Windows.Forms.Button
    Private WithEvents iconList As System.Windows.Forms.ImageList
    Public WithEvents lblTotalProgress As System.Windows.Forms.Label
    Public WithEvents TotalProgressBar As System.Windows.Forms.ProgressBar

    ''' <summary>
    ''' Sets the sync control's fixed connection and folder settings from gPortNumber, gUser and
    ''' gFilesToSend; it must run before any Push, and SendDataOnly later overrides the two
    ''' directories per send.
    ''' </summary>
    Private Sub UpdateRAClient()
        Try
            AxRAClient1.ServerName = "rsync.transfer-server.example"
            ' A non-numeric gPortNumber throws here, so the properties after this line keep their
            ' previous values and the catch shows the registration message.
            AxRAClient1.ServerPort = System.Convert.ToInt32(gPortNumber)
            AxRAClient1.CertificateName = "SelriNix"
            AxRAClient1.Username = gUser
            AxRAClient1.BlockSize = 5000
            AxRAClient1.Algorithm = SyncClientLib.StrongAlgorithm.SHA1

            AxRAClient1.ReceiveTimeout = 600000
            AxRAClient1.SyncDirectory = "C:\Accounting Data"
            AxRAClient1.PullDirectory = "C:\Accounting Data"
            AxRAClient1.ArchiveName = "archive.zip"
            ' Filters default to every file and narrow to .qbw only when gFilesToSend matches that
            ' exact text.
            AxRAClient1.FileFilters = "*"
            If gFilesToSend = "QBWs only" Then AxRAClient1.FileFilters = "*.qbw"

            AxRAClient1.Recurse = False
        Catch ex As Exception
            MyMessageBox.ShowBox("Error with rsync library registration")
        End Try
    End Sub

    Private Sub mainFormClient_Load(eventSender As System.Object, eventArgs As System.EventArgs) Handles MyBase.Load

        ' A missing data folder is only reported here; loading continues, and SendDataOnly checks
        ' again and stops.
        If Not System.IO.Directory.Exists(gDirectory) Then
            AddMessage(Message10)
        End If

        ' Any configuration file other than clremote.cfg hides the panels and buttons tied to
        ' folder selection and retrieval and retitles the window.
        If ConfigFileName <> "clremote.cfg" Then
            Me.Text = "RAS Primary Tool"

            groupBoxSS1.Visible = False
            groupBoxSS2.Visible = False
            btnFavFolders.Visible = False
            btnSelect.Visible = False
            SSProgressBar.Visible = False
            Label10.Visible = False
            Panel1.Visible = False
            btnSecureRetrieve.Visible = False
            btnOpenLeftSide.Visible = False
        End If

        ' Centres the form on the screen, e.g. screen width 1920 and form width 800 give X = 960 -
        ' 400 = 560.
        Location = New System.Drawing.Point(CInt((My.Computer.Screen.Bounds.Size.Width / 2) - (Me.Width / 2)), CInt((My.Computer.Screen.Bounds.Size.Height / 2) - (Me.Height / 2)))
        ' The printer install button is hidden if the driver catalog exists in either of the two
        ' checked locations.
        If System.IO.File.Exists("C:\Program Files (x86)\Splashtop\Splashtop Remote\Server\Driver\STPrinter\stprinter.cat") Then
            btnInstallSplashPrinter.Visible = False
        End If
        If System.IO.File.Exists("C:\Windows\System32\DriverStore\FileRepository\stprinter.inf_amd64_6614690b0487d38a\stprinter.cat") Then
            btnInstallSplashPrinter.Visible = False
        End If
        UpdateRAClient()
        statusBox.Text = "My Client ID is " & gUser & vbNewLine & "Double click to expand this text box" & vbNewLine
        SSInitialize()
        ' Any failure reading the update flag is ignored so the form still opens; a flag of 1
        ' opens the update page for this user.
        Try
            Dim API As New RASAPIInteract
            If API.GetFlag("UpdateFlag", gUser) = 1 Then
                OpenWebPage("https://clients.transfer-portal.example/ClientsAndFirms/Clients/UpdateTool/" & gUser)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Appends to the visible box and scrolls to the end, and also to ShowAllStatusBox;
    ''' ClearMessageBox only empties the local box, so the other keeps the full history.
    ''' </summary>
    Public Sub AddMessage(ByRef messageText As Object)
        statusBox.Text = statusBox.Text & messageText & vbCr & vbLf
        statusBox.SelectionStart = statusBox.Text.Length
        statusBox.ScrollToCaret()

        ShowAllStatusBox.statusBox.AppendText(messageText & vbCr & vbLf)
    End Sub

    Public Sub ClearMessageBox()
        statusBox.Clear()
    End Sub

    ''' <summary>
    ''' NoClick is reset after SendDataOnly returns, including early exits, because SendDataOnly
    ''' catches its own exceptions.
    ''' </summary>
    Public Sub SRD()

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
        Call SendDataOnly()
        NoClick = 0

    End Sub

    Private Sub SendDataOnly()
        Dim iCnt As Integer
        Dim LastFileName As String
        Dim API As RASAPIInteract
        Try
            API = New RASAPIInteract

            Try
                ' Running processes named qbw32 are ended and awaited so their files are not held
                ' open during the copy and push; failures to stop one are ignored.
                For Each prog As Process In System.Diagnostics.Process.GetProcessesByName("qbw32")
                    prog.Kill()
                    prog.WaitForExit()
                Next
            Catch
            End Try

            ReviewOrWorking = "Review"

            Call AddMessage(Message1)

            AxRAClient1.Password = gPassword

            rsyncError = False
            WriteFileLog("Sendonly 1")
            If Not System.IO.Directory.Exists(gDirectory) Then
                AddMessage(Message10)
                Exit Sub
            End If
            ' iCnt counts files directly in gDirectory matching the same pattern later used for
            ' lock checks and copying; zero matches stops the send with Message8.
            If gFilesToSend = "QBWs only" Then
                iCnt = System.IO.Directory.GetFiles(gDirectory, "*.qbw").Length
            Else
                iCnt = System.IO.Directory.GetFiles(gDirectory).Length
            End If
            If gFilesToSend = "QBWs only" Then
                LastFileName = "*.qbw"
            Else
                LastFileName = "*.*"
            End If

            If CheckFileLocks(gDirectory, LastFileName) Then
                AddMessage(Message5)
                Exit Sub
            End If

            ' Either server flag set to 1 means a transfer is already pending, so this send is
            ' refused.
            If API.GetFlag("ClientTo", gUser) = 1 Then
                AddMessage(Message7)
                Exit Sub
            End If
            If API.GetFlag("FirmTo", gUser) = 1 Then
                AddMessage(Message7)
                Exit Sub
            End If

            WriteFileLog("Sendonly 2")
            If iCnt = 0 Then
                AddMessage(Message8)
                Exit Sub
            End If

            CheckForLiveFiles()

            ' Backup-type files are moved out to ArchiveDir before copying, so they are neither
            ' copied to BackupDir nor pushed.
            MoveFilesWithWildCard(gDirectory, ArchiveDir, "*.ptb")
            MoveFilesWithWildCard(gDirectory, ArchiveDir, "*.qbb")

            WriteFileLog("Sendonly 3")

            PutInfoTxt("clientinfo.txt")
            WriteFileLog("Sendonly 4")


            DisplayMessage = Message5
            Call AddMessage("Backing up the data")

            '*************************************************************
            '*           Back up the data                        *
            '*************************************************************
            Call UnMarkReadOnly(BackupDir)
            ' Read-only marks are cleared before copying so existing backup files can be
            ' overwritten; BackupDir is made read-only again afterwards.
            Call UnMarkReadOnly(gDirectory)
            SendFromBackup = 0
            ' SendFromBackup is reset to 0 first so a stale value is not used if the flag read
            ' fails.
            SendFromBackup = API.GetFlag("SendFromBackup", gUser)
            If SendFromBackup = 1 Then
                moveBackup.RefreshFileLists()
                moveBackup.ArchiveAll()
                PutInfoTxt("clientinfo.txt")
            End If

            If gFilesToSend = "QBWs only" Then
                If NeedsCopyToBackupFolder("*.qbw") Then
                    If Not CopyFilesWithWildCard(gDirectory, BackupDir & "\", "*.qbw") Then
                        AddMessage(Message12)
                        Exit Sub
                    End If
                End If
            Else
                If NeedsCopyToBackupFolder("*.*") Then
                    If Not CopyFilesWithWildCard(gDirectory, BackupDir & "\", "*.*") Then
                        AddMessage(Message12)
                        Exit Sub
                    End If
                End If
            End If


            Call MarkReadOnly(BackupDir)

            WriteFileLog("Sendonly 5")
            PutInfoTxt("clientinfo.txt")
            WriteFileLog("Sendonly 6")

            DisplayMessage = Message4
            WriteFileLog("Sendonly 7")

            ' With SendFromBackup 1 the push reads from BackupDir, so the user may reopen the
            ' program on the live files; otherwise the live folder itself is pushed.
            If SendFromBackup = 1 Then
                Call AddMessage("You may now open your accounting program...Do not close the Tool but you may minimize it")
                WriteFileLog("SyncDirectory = " & BackupDir)
                WriteFileLog("PullDirectory = " & BackupDir)
                AxRAClient1.SyncDirectory = BackupDir
                AxRAClient1.PullDirectory = BackupDir
            Else
                Call AddMessage("Do not open accounting program till transfer completes")
                WriteFileLog("SyncDirectory = " & gDirectory)
                WriteFileLog("PullDirectory = " & gDirectory)
                AxRAClient1.SyncDirectory = gDirectory
                AxRAClient1.PullDirectory = gDirectory
            End If
            WriteFileLog("Sendonly 8")

            AxRAClient1.Push("SRD")
            WriteFileLog("Sendonly 9")

            rsyncProcessing = True
            ' DoEvents keeps the form responsive and lets event handlers run; the loop exits only
            ' when rsyncProcessing is set back to False.
            Do While rsyncProcessing = True
                Application.DoEvents()
            Loop

            ' Later checks override earlier ones, e.g. BadPasswordOrLogin 1 and VerifyClosed 1
            ' together end with Message5, not Message3.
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
                Call ClearMessageBox()
                Call AddMessage(DisplayMessage)
                Exit Sub
            End If

            WriteFileLog("Sendonly 10")
            ' Server flags change only after a push without rsyncError; SendFromBackup is cleared
            ' so the next send uses the live folder unless the flag is set again.
            API.SetFlag("SendOnly", gUser, 1)
            WriteFileLog("Sendonly 14")
            If SendFromBackup = 1 Then
                API.SetFlag("SendFromBackup", gUser, 0)
            End If

            Call ClearMessageBox()
            Call AddMessage(Message9)
        Catch ex As Exception
            ' Shows whichever DisplayMessage the last completed step set, logs the error, and
            ' flags rsyncError for later checks.
            AddMessage(DisplayMessage)
            WriteFileLog(Err.Number)
            WriteFileLog(Err.Description)
            rsyncError = True
        End Try
    End Sub

    Private Sub btnFavFolders_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles btnFavFolders.Click
        SSFavFolders.Show()
    End Sub

    Private Sub mainFormClient_FormClosing(eventSender As System.Object, eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing is cancelled while a transfer holds NoClick, and a prompt is shown instead.
        If NoClick = 1 Then
            eventArgs.Cancel = True
            ExitContinue.ShowBox()
        End If

    End Sub

    ''' <summary>
    ''' Same guards as SRD, but runs ClientFROM inside the NoClick window.
    ''' </summary>
    Public Sub RWD()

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
        Call ClientFROM()
        NoClick = 0

    End Sub

    ''' <summary>
    ''' Stores the password and opens SWDContinue without setting NoClick, so the guard is left to
    ''' whatever that form starts.
    ''' </summary>
    Public Sub SWD()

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
        SWDContinue.Show()

    End Sub

End Class
