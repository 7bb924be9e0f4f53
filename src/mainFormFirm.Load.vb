' Sets up the firm's main window as it loads. It checks that the RAS folder exists, centres the
' form, and puts a placeholder prompt in each client combo box. It then configures the AxRAClient1
' sync component and either logs in straight away or shows the login form. AddMessage and
' ClearMessageBox manage the status text, and AddMessage also copies each line to
' ShowAllStatusBox. ChooseSyncFolder picks, for gUser, the review, fromclient or toclient folder
' that holds the most recently written .qbw or .dat file.
Imports System.IO
Imports SyncClientLib
Partial Friend Class mainFormFirm
    Inherits System.Windows.Forms.Form

    Public WithEvents statusBox As System.Windows.Forms.TextBox
    Private WithEvents cboClients As System.Windows.Forms.ComboBox
    Private WithEvents cbRetrieves As System.Windows.Forms.ComboBox
    Private WithEvents cbSends As System.Windows.Forms.ComboBox
    Private WithEvents gbLogin As System.Windows.Forms.Panel
    Private WithEvents Panel2 As System.Windows.Forms.Panel
    Private WithEvents txtNVClient As System.Windows.Forms.Label
    Private WithEvents Panel1 As System.Windows.Forms.Panel
    Private WithEvents txtSplashClient As System.Windows.Forms.Label
    Private WithEvents txtExploreFolders2 As System.Windows.Forms.Label
    Private WithEvents btnTransferExploreFolders2 As System.Windows.Forms.Button
    Private WithEvents groupBoxSS1 As System.Windows.Forms.Panel
    Private WithEvents btnFavorites As System.Windows.Forms.Button
    Private WithEvents btnAll As System.Windows.Forms.Button
    Private WithEvents tvAll As System.Windows.Forms.TreeView
    Private WithEvents groupBoxSS2 As System.Windows.Forms.Panel
    Private WithEvents lvSecureSend As System.Windows.Forms.ListView
    Private WithEvents chName As System.Windows.Forms.ColumnHeader
    Private WithEvents chSize As System.Windows.Forms.ColumnHeader
    Private WithEvents chModified As System.Windows.Forms.ColumnHeader
    Private WithEvents chType As System.Windows.Forms.ColumnHeader
    Private WithEvents chLocation As System.Windows.Forms.ColumnHeader
    Private WithEvents btnDelete As System.Windows.Forms.Button
    Private WithEvents btnClear As System.Windows.Forms.Button
    Private WithEvents btnSecureSend As System.Windows.Forms.Button
    Private WithEvents iconList As System.Windows.Forms.ImageList
    Private WithEvents cbSRClientList As System.Windows.Forms.ComboBox
    Private WithEvents btnSelect As System.Windows.Forms.Button
    Public WithEvents lblTotalProgress As System.Windows.Forms.Label
    Public WithEvents TotalProgressBar As ProgressBar

    ''' <summary>
    ''' Sets every AxRAClient1 property in one Try block, so the first exception skips all the
    ''' assignments after it and only shows a message box.
    ''' </summary>
    Private Sub UpdateRAClient()
        Try
            ' register component for initial setup
            AxRAClient1.ServerName = "rsync.example"
            ' Convert.ToInt32 throws on non-numeric gPortNumber text, which sends control to the
            ' Catch before any later property is set.
            AxRAClient1.ServerPort = Convert.ToInt32(gPortNumber)
            AxRAClient1.CertificateName = "SelriNix"

            AxRAClient1.BlockSize = 5000
            AxRAClient1.Algorithm = SyncClientLib.StrongAlgorithm.Blowfish
            ' Note: receive timeout is in milliseconds
            AxRAClient1.ReceiveTimeout = 600000  '10 minutes
            AxRAClient1.SyncDirectory = "C:\Accounting Data"
            AxRAClient1.PullDirectory = "C:\Accounting Data"
            AxRAClient1.ArchiveName = "archive.zip"
            AxRAClient1.FileFilters = "*"
            AxRAClient1.Recurse = False
        Catch ex As Exception
            MyMessageBox.ShowBox("Error with rsync library registration")
        End Try

    End Sub
    ''' <summary>
    ''' UpdateRAClient and SSInitialize run before either login path, so the sync component is
    ''' configured whichever branch is taken.
    ''' </summary>
    Private Sub mainFormFirm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' A missing RAS folder only produces a warning; loading carries on.
        If Not Directory.Exists(RASFolder) Then
            MyMessageBox.ShowBox("RAS Folder Does Not Exist")
            AddMessage("RAS Folder Does Not Exist")
        End If

        ' Centres the form on the screen, e.g. a 1920-wide screen and an 800-wide form give X =
        ' 960 - 400 = 560; the "/" results are Doubles, implicitly converted to Integer.
        Me.Location = New Point(My.Computer.Screen.Bounds.Size.Width / 2 - Me.Width / 2, My.Computer.Screen.Bounds.Size.Height / 2 - Me.Height / 2)

        ' Each box gets one placeholder item, and SelectedIndex 0 makes that prompt the visible
        ' text.
        cbRetrieves.Items.Add("Login to see clients to be retrieved")
        cbRetrieves.SelectedIndex = 0
        cbSends.Items.Add("Login to see clients to send")
        cbSends.SelectedIndex = 0
        cboClients.Items.Add("Login to see clients to be retrieved")
        cboClients.SelectedIndex = 0
        cbSRClientList.Items.Add("Login to see clients to be retrieved")
        cbSRClientList.SelectedIndex = 0

        UpdateRAClient()

        ' notify firm to look at 
        statusBox.Text = "The RAS Folder is " + RASFolder + vbCrLf +
                "Double click to expand this text box" + vbCrLf
        SSInitialize()

        ' The relative path is resolved against the working directory; if up.txt exists there,
        ' login runs directly and the login panel is hidden before the form is shown.
        If IO.File.Exists("up.txt") Then
            Firm_Login() 'bypass login screen if already logged in
            gbLogin.Visible = False
            Me.Show()
        Else
            Me.Show()
            FirmLogin.ShowForm()
        End If

    End Sub
    ''' <summary>
    ''' messageText is untyped, so it arrives as Object and is joined with "&amp;"; moving the caret
    ''' to the end and scrolling keeps the newest line in view.
    ''' </summary>
    Public Sub AddMessage(ByRef messageText)
        statusBox.Text = statusBox.Text & messageText & vbCrLf
        statusBox.SelectionStart = statusBox.Text.Length
        statusBox.ScrollToCaret()
        ' Mirrors the line to the default ShowAllStatusBox instance, which My.Forms creates on
        ' first access.
        My.Forms.ShowAllStatusBox.statusBox.AppendText(messageText & vbCrLf)
    End Sub
    ''' <summary>
    ''' Clears only this form's box; the copy in ShowAllStatusBox keeps its history.
    ''' </summary>
    Public Sub ClearMessageBox()
        statusBox.Clear()
    End Sub

    ''' <summary>
    ''' Keeps the smallest file age in days. lowest starts at 1000, so older files never win, and
    ''' the review folder is the default. A backup folder replaces it only with a strictly newer
    ''' file, e.g. review 3 days, fromclient 1 and toclient 1 gives fromclient.
    ''' </summary>
    Private Function ChooseSyncFolder()
        Try
            Dim lastsaved, lowest As Object
            Dim l_datetoday, l_filewrotedate As Date
            Dim l_files() As String
            lowest = 1000
            ' Today's date without the time of day, so DateDiff compares against today's
            ' midnight.
            l_datetoday = Date.Today
            ChooseSyncFolder = gReviewDirectory & "\" & gUser

            If Directory.Exists(gReviewDirectory & "\" & gUser) Then
                l_files = GetFilesMultipleExt(gReviewDirectory & "\" & gUser, "*.qbw|*.dat")
                For Each i In l_files
                    l_filewrotedate = File.GetLastWriteTime(i)
                    ' DateDiff counts day boundaries up to today's midnight, so a file written
                    ' today gives 0 and one written late yesterday gives 1.
                    lastsaved = DateDiff(DateInterval.Day, l_filewrotedate, l_datetoday)
                    If lastsaved < lowest Then
                        lowest = lastsaved
                    End If
                Next
            End If
            If Directory.Exists(gBackupDirectory & "\" & gUser & "\fromclient\") Then
                l_files = GetFilesMultipleExt(gBackupDirectory & "\" & gUser & "\fromclient\", "*.qbw|*.dat")
                For Each i In l_files
                    l_filewrotedate = File.GetLastWriteTime(i)
                    lastsaved = DateDiff(DateInterval.Day, l_filewrotedate, l_datetoday)
                    If lastsaved < lowest Then
                        lowest = lastsaved
                        ChooseSyncFolder = gBackupDirectory & "\" & gUser & "\fromclient\"
                    End If
                Next
            End If
            If Directory.Exists(gBackupDirectory & "\" & gUser & "\toclient\") Then
                l_files = GetFilesMultipleExt(gBackupDirectory & "\" & gUser & "\toclient\", "*.qbw|*.dat")
                For Each i In l_files
                    l_filewrotedate = File.GetLastWriteTime(i)
                    lastsaved = DateDiff(DateInterval.Day, l_filewrotedate, l_datetoday)
                    If lastsaved < lowest Then
                        lowest = lastsaved
                        ChooseSyncFolder = gBackupDirectory & "\" & gUser & "\toclient\"
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any exception during the scan, such as an unreadable folder, falls back to the
            ' review folder.
            ChooseSyncFolder = gReviewDirectory & "\" & gUser
        End Try

    End Function
End Class
