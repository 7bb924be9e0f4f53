Imports System.IO

''' <summary>
''' The values every form shares, the status messages, and the start: Sub Main picks the tool from the
''' first argument (client, primary, firm or secondary), reads its config file beside the exe in the
''' order its setup form writes it, and runs the main form, or the setup form when there is no config.
''' </summary>
Public Module mGlobals

    ''' <summary>
    ''' StartTool replaces this default for each tool before any config is read.
    ''' </summary>
    Public ConfigFileName As String = "clremote.cfg"
    Public gUser As String = ""
    Public gPassword As String = ""
    Public gDirectory As String = ""
    ''' <summary>
    ''' Port is kept as text. TestPort converts it with CInt.
    ''' </summary>
    Public gPortNumber As String = "9000"
    Public gFilesToSend As String = "All"
    Public RASFolder As String = ""
    Public gBackupDirectory As String = ""
    Public gReviewDirectory As String = ""
    Public BackupDir As String = ""
    Public ArchiveDir As String = ""
    Public StorageDir As String = ""
    Public ReviewDir As String = ""
    Public WorkDir As String = ""
    Public gDesktopDir As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

    ''' <summary>
    ''' SWDContinue sets this to 1 while a transfer runs and back to 0 after.
    ''' </summary>
    Public NoClick As Integer = 0
    Public rsyncProcessing As Boolean = False
    Public rsyncError As Boolean = False
    Public BadPasswordOrLogin As Integer = 0
    Public TransferDisconnected As Integer = 0
    Public VerifyClosed As Integer = 0
    Public DisplayMessage As String = ""
    Public SendFromBackup As Integer = 0
    Public ReviewOrWorking As String = ""
    Public LoginToken As String = ""
    Public _strUsername As String = ""
    Public _strPassword As String = ""

    Public BuildDate As String = My.Application.Info.Version.ToString()
    Public CompileDate As String = File.GetLastWriteTime(GetType(mGlobals).Assembly.Location).ToString()

    ''' <summary>
    ''' Module fields initialize in declaration order, so Message0 must stay above Message6 and
    ''' Message12. Otherwise they would append an empty string.
    ''' </summary>
    Public Message0 As String = " - please contact support"
    Public Message1 As String = "Starting the transfer..."
    Public Message2 As String = "Sending files..."
    Public Message3 As String = "ERROR: The ID or password is not correct"
    Public Message3B As String = "ERROR: The ID or password is not correct - Caps Lock is on"
    Public Message4 As String = "ERROR: The connection was dropped, please try again"
    Public Message5 As String = "ERROR: Files are still open, please close your accounting program and try again"
    Public Message6 As String = "ERROR: The transfer failed" & Message0
    Public Message7 As String = "There is no data waiting for this transfer"
    Public Message8 As String = "There are no files to send"
    Public Message9 As String = "Transfer complete"
    Public Message10 As String = "ERROR: The transfer folder does not exist, please Reconfigure"
    Public Message11 As String = "ERROR: Files are open in the work folder, please close them and try again"
    Public Message12 As String = "ERROR: The backup copy failed" & Message0

    Public Sub Main()
        ' Element 0 is the exe path, so the tool name is args(1). With no argument the tool is
        ' "client".
        Dim args As String() = Environment.GetCommandLineArgs()
        Application.EnableVisualStyles()
        ' The message loop ends when the returned form closes.
        Application.Run(StartTool(If(args.Length > 1, args(1), "client")))
    End Sub

    ''' <summary>
    ''' Loads the tool's config into the globals and returns its main form, or opens and returns its
    ''' setup form when the config file is missing.
    ''' </summary>
    Public Function StartTool(tool As String) As Form
        ' Lower-casing lets "Firm" or "FIRM" match.
        tool = tool.ToLower()
        ' Any unrecognised name, for example "server", falls back to clremote.cfg and the client
        ' tool.
        ConfigFileName = If(tool = "primary", "bzmainremote.cfg", If(tool = "firm", "acremote.cfg", If(tool = "secondary", "bzremote.cfg", "clremote.cfg")))
        Dim cfgFile As String = My.Application.Info.DirectoryPath & "\" & ConfigFileName
        If Not File.Exists(cfgFile) Then
            If tool = "firm" Then
                My.Forms.frmSetupFirm.ShowBox()
                Return My.Forms.frmSetupFirm
            ElseIf tool = "secondary" Then
                My.Forms.frmSetupRemote.ShowBox()
                Return My.Forms.frmSetupRemote
            End If
            ' Reached for client, primary and any unknown tool.
            My.Forms.frmSetupClient.ShowBox()
            Return My.Forms.frmSetupClient
        End If

        ' A config with fewer lines than are read below throws IndexOutOfRangeException.
        Dim lines As String() = File.ReadAllLines(cfgFile)
        If tool = "firm" Then
            ' This strips the 11-character prefix "RAS Folder=". For example, "RAS Folder=D:\"
            ' gives "D:\", which the next line trims to "D:", so gDirectory becomes "D:\work"
            ' rather than "D:\\work".
            RASFolder = lines(0).Substring(Len("RAS Folder="))
            If Right(RASFolder, 2) = ":\" Then RASFolder = Left(RASFolder, Len(RASFolder) - 1)
            ' The firm config holds only the folder and the port; gUser stays empty.
            gPortNumber = lines(1)
            gDirectory = RASFolder & "\work"
            gReviewDirectory = RASFolder & "\review"
            gBackupDirectory = RASFolder & "\backup"
            Return My.Forms.mainFormFirm
        End If

        ' Line order is user, directory, files to send, port.
        gUser = lines(0)
        gDirectory = lines(1)
        gFilesToSend = lines(2)
        gPortNumber = lines(3)
        ' For example, gDirectory "E:\rem" and gUser "abc" give ReviewDir "E:\rem\review\abc" and
        ' WorkDir "E:\rem\work\abc".
        If tool = "secondary" Then
            gReviewDirectory = gDirectory & "\review"
            gBackupDirectory = gDirectory & "\backup"
            ReviewDir = gReviewDirectory & "\" & gUser
            WorkDir = gDirectory & "\work\" & gUser
            BackupDir = gBackupDirectory & "\" & gUser
            Return My.Forms.mainFormRemote
        End If
        ' Primary also arrives here, so it runs mainFormClient with the client's folders.
        BackupDir = gDirectory & "\backup"
        ArchiveDir = gDirectory & "\archive"
        StorageDir = gDirectory & "\storage"
        Return My.Forms.mainFormClient
    End Function

End Module
