' Handles the support menu, the firm login and the secure-send upload for this form. The support
' and upload paths send log files through AxRAClient1 and then spin on the shared rsyncProcessing
' flag until something outside these methods clears it. Firm login loads or saves encoded
' credentials in up.txt, gets LoginToken through RASAPIInteract and fills the retrieve and send
' combo boxes. Choosing a combo entry copies that client's id and password into the username and
' password boxes. Secure send uploads the files listed in lvSecureSend to URLs returned by
' Documents, keyed by the client whose ID cbSRClientList_Change put into SRusername.
Imports System.IO
Imports RASLibrary

Partial Class mainFormFirm
    Inherits System.Windows.Forms.Form

    Public WithEvents Explore_Tool_Folder As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TaskMgr As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents UpdateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Instructions As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents lblClientID As System.Windows.Forms.Label
    Public WithEvents lblClientPwd As System.Windows.Forms.Label
    ''' <summary>
    ''' HostedToolStripDown hides the desktop-sharing page and removes it from this control, and
    ''' LoginToolStripMenuItem_Click selects its third tab (index 2).
    ''' </summary>
    Private WithEvents tabGlobalRASControl As LORVIROClientTool.LORVIROTabControl
    Private WithEvents txtSupportTicket As Label
    Private WithEvents btnSupportTicket As Button
    Private WithEvents tabGlobalDesktopSharing As TabPage
    Private WithEvents txtRASMgmt As Label
    Private WithEvents btnRASMgmt As Button

    'Variables needed throughout module for lists returned from ClientRetrieves() and ClientSends() API call

#Region "LORVIRO Menu"
    ''' <summary>
    ''' Sends FirmTool.log and then receiver.log, but only those that exist in the application
    ''' folder. Each send waits for rsyncProcessing to drop before going on, and MyDelay(2) runs
    ''' between the two sends. Only after both sends are gUser and senddiagsfirm.txt written.
    ''' </summary>
    Private Sub btnSupportDiagsLogs_Click(sender As Object, e As EventArgs) Handles btnSupportDiagsLogs.Click
        Dim AppPath As String = My.Application.Info.DirectoryPath

        ' An empty ID stops the method before any file is sent or any global is touched, so the
        ' inner ID checks below always pass.
        If username.Text = "" Then
            MyMessageBox.ShowBox("Please indicate ID in Transfer Accounting Data tab")
            Exit Sub
        End If

        Try
            'makes use of global variables gUser, and rsyncProcessing to indicate to putRsyncFeedback that a log has been sent
            If File.Exists(AppPath + "\FirmTool.log") Then
                If username.Text <> "" Then   'client was logged in with ID
                    ' The flag is raised before SendFile so that the wait loop sees it as true.
                    ' The loop ends only when rsyncProcessing is cleared elsewhere, because
                    ' nothing in this method clears it. DoEvents keeps the form painting and lets
                    ' that clearing code run.
                    rsyncProcessing = True
                    AxRAClient1.Username = username.Text
                    AxRAClient1.SendFile(AppPath + "\FirmTool.log")
                    'because file is sent with setting of flag first, now we wait for file to send via same call to rsync
                    While rsyncProcessing
                        Application.DoEvents()
                    End While
                End If
            End If
            ' Gives a pause between the two log sends. It runs even when FirmTool.log did not
            ' exist.
            MyDelay(2)

            'makes use of global variables gUser, and rsyncProcessing to indicate to putRsyncFeedback that a log has been sent
            If File.Exists(AppPath + "\receiver.log") Then
                If username.Text <> "" Then   'client was logged in with ID
                    rsyncProcessing = True
                    AxRAClient1.Username = username.Text
                    AxRAClient1.SendFile(AppPath + "\receiver.log")
                    'because file is sent with setting of flag first, now we wait for file to send via same call to rsync
                    While rsyncProcessing
                        Application.DoEvents()
                    End While
                End If
            End If

            ' gUser is derived from the ID only after the sends have finished. PutFirmInfoTxt is
            ' then called, and CheckForLiveFiles also passes gUser to the API.
            gUser = RemoveLeadingZeros(username.Text)

            PutFirmInfoTxt("senddiagsfirm.txt")
            MyMessageBox.ShowBox("Logs have been sent")
        Catch ex As Exception
            ' Clears the shared flag so code reading it later does not treat a send as still
            ' running, and tells the user the logs did not go.
            rsyncProcessing = False
            MyMessageBox.ShowBox("Logs were not sent: " + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each of the three port buttons calls TestPort with a host name and a port given as a string.
    ''' The Boolean result only chooses the success or failure message, and nothing is stored.
    ''' </summary>
    Private Sub btnSupportTransferPort_Click(sender As Object, e As EventArgs) Handles btnSupportTransferPort.Click

        If TestPort("rsync.service.example", "9000") = True Then
            MyMessageBox.ShowBox("Connectivity to Transfer service is successful")
        Else
            MyMessageBox.ShowBox("Connectivity to Transfer service FAILED contact support")
        End If
    End Sub

    Private Sub btnSupportSecureSendPort_Click(sender As Object, e As EventArgs) Handles btnSupportSecureSendPort.Click

        If TestPort("ssapi.service.example", "443") = True Then
            MyMessageBox.ShowBox("Connectivity to Secure Send service is successful")
        Else
            MyMessageBox.ShowBox("Connectivity to Secure Send service FAILED contact support")
        End If
    End Sub

    Private Sub btnSupportHostingPort_Click(sender As Object, e As EventArgs) Handles btnSupportHostingPort.Click

        If TestPort("hosting2.service.example", "443") = True Then
            MyMessageBox.ShowBox("Connectivity to Hosting service is successful")
        Else
            MyMessageBox.ShowBox("Connectivity to Hosting service FAILED contact support")
        End If
    End Sub

    Private Sub btnLORVIROMgmt_Click(sender As Object, e As EventArgs) Handles btnRASMgmt.Click

        ' RASAPI_LoggedIn is only set to true by RASAPI_Login after a token has come back. The
        ' username and password are escaped as separate path segments so that a slash or space in
        ' them cannot split the URL; for example "a/b" becomes "a%2Fb".
        If RASAPI_LoggedIn Then
            Process.Start("https://firms.service.example/ClientsAndFirms/Firms/LoginPage/" + Uri.EscapeDataString(_strUsername) + "/" + Uri.EscapeDataString(_strPassword) + "/Home")
        Else
            MyMessageBox.ShowBox("Click Login button above")
        End If
    End Sub

    Private Sub btnSplashtop_Click(eventSender As Object, eventArgs As EventArgs) Handles btnSplashtop.Click

        ' Starts the installed remote client from its fixed install path when it is present.
        ' Otherwise it starts the installer, which is named by a relative file name resolved by
        ' RunThis.
        If File.Exists("C:\Program Files (x86)\Splashtop\Splashtop Remote\Client for STB\clientoobe.exe") Then
            RunThis("C:\Program Files (x86)\Splashtop\Splashtop Remote\Client for STB\clientoobe.exe")
        Else
            RunThis("Splashtop_Business_Win_INSTALLER.exe")
        End If
    End Sub

    Private Sub btnNV_Click(sender As Object, e As EventArgs) Handles btnNV.Click
        RunThis("netviewerB_o2o$vtnr=26837.exe")
    End Sub

    Private Sub btnSplashClient_Click(sender As Object, e As EventArgs) Handles btnSplashClient.Click
        RunThisWithArgs("SplashtopSOS.exe", "/s /i")
    End Sub

    Private Sub btnNVClient_Click(sender As Object, e As EventArgs) Handles btnNVClient.Click
        RunThis("nvClient.exe")
    End Sub

    Public Sub Explore_Temp_Folder_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Explore_Temp_Folder.Click
        RunThis(TempFolder)
    End Sub

    Public Sub Explore_Tool_Folder_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Explore_Tool_Folder.Click
        RunThis(My.Application.Info.DirectoryPath)
    End Sub

    Public Sub Instructions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Instructions.Click
        OpenWebPage("https://www.service.example/HomePage/FirmTool")
    End Sub

    Public Sub Reconfigure_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Reconfigure.Click

        ' A NoClick of zero means no transfer is running, and any other value blocks the setup
        ' dialog.
        If NoClick = 0 Then
            frmSetupFirm.ShowBox()
        Else
            MyMessageBox.ShowBox("You can not use this utility" + vbLf + "while a transfer is in progress")
        End If
    End Sub

    Public Sub Remove_Encrypted_Passwords_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Remove_Encrypted_Passwords.Click

        ' The relative path is resolved against the current directory. File.Delete does not throw
        ' when the file is already gone. With up.txt removed, the next Firm_Login uses whatever
        ' credentials are held in memory, and LoginToolStripMenuItem_Click switches to the login
        ' tab instead of logging in.
        File.Delete("up.txt")
        gbLogin.Visible = True

    End Sub

    Public Sub TaskMgr_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TaskMgr.Click
        RunThis("taskmgr.exe")
    End Sub

    Public Sub Tool_Version_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Tool_Version.Click
        MyMessageBox.ShowBox("Build: " + BuildDate + vbLf + "Compile Date: " + CompileDate)
    End Sub

    Public Sub UpdateToolStripMenuItem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles UpdateToolStripMenuItem.Click
        OpenWebPage("https://www.service.example/downloadfiles/SyncFirmSetup.exe")
    End Sub

    Public Sub ShowIDPassword_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ShowClientIDPasswordEntry.Click
        lblClientID.Visible = True
        lblClientPwd.Visible = True
        username.Visible = True
        password.Visible = True
    End Sub
#End Region
#Region "Firm Logins"
    ''' <summary>
    ''' Calls the API only while LoginToken is empty, so an existing token is reused and
    ''' RASAPI_LoggedIn is left as it is. Any failure is swallowed and leaves the token empty, which
    ''' Firm_Login then turns into its error message.
    ''' </summary>
    Private Sub RASAPI_Login()
        Try
            Dim r As New RASAPIInteract

            If LoginToken = "" Then
                LoginToken = r.APILogin(_strUsername, _strPassword).tokenString
                RASAPI_LoggedIn = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds cbRetrieves from the API with a placeholder always at index 0, followed by one "id
    ''' - companyName" entry per client; for example id "42" with company "Acme" gives "42 - Acme".
    ''' An exception leaves the box partly filled or unchanged. The cursor reset sits outside the
    ''' Try so that it runs either way.
    ''' </summary>
    Private Sub RefreshcbRetrieves()
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim r As New RASAPIInteract

            RetrieveList = r.ClientRetrieves(LoginToken)

            cbRetrieves.Items.Clear()

            If RetrieveList.Count = 0 Then
                cbRetrieves.Items.Add("No Pending Clients")
            Else
                cbRetrieves.Items.Add("Select a Pending Client ...")

                For Each client As RASAPIData.clientData In RetrieveList
                    cbRetrieves.Items.Add(client.id + " - " + client.companyName)
                Next
            End If

            ' Moving from -1 to 0 after Clear raises cbRetrieves_Change. The placeholder matches
            ' no client, so the ID and password boxes keep their values.
            cbRetrieves.SelectedIndex = 0

        Catch ex As Exception
        End Try

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub btnRefreshcbRetrieves_Click(sender As Object, e As EventArgs) Handles btnRefreshcbRetrieves.Click
        If RASAPI_LoggedIn Then
            RefreshcbRetrieves()
        End If
    End Sub

    ''' <summary>
    ''' Finds the client by rebuilding the same display string used when the box was filled. The
    ''' loop does not stop on a match, so when two clients produce the same string, the later one
    ''' wins.
    ''' </summary>
    Private Sub cbRetrieves_Change(sender As Object, e As EventArgs) Handles cbRetrieves.SelectedIndexChanged

        Dim RetrieveSelection As String = CStr(cbRetrieves.SelectedItem)

        For Each client As RASAPIData.clientData In RetrieveList
            If RetrieveSelection = client.id + " - " + client.companyName Then
                username.Text = client.id
                password.Text = client.password
            End If
        Next
    End Sub

    Private Sub btnTransferExploreFolders2_Click(sender As Object, e As EventArgs) Handles btnTransferExploreFolders2.Click
        RunThis(RASFolder + "\documents")
    End Sub

    ''' <summary>
    ''' Order matters here. Saved credentials are decoded first, then both APIs are logged into, and
    ''' an empty token aborts before the lists are refreshed or anything is saved. Without up.txt,
    ''' the _strUsername and _strPassword values already held are used.
    ''' </summary>
    Sub Firm_Login()

        PleaseWait.Show()
        ' Lets the wait form paint before the blocking login calls start.
        Application.DoEvents()
        Try
            Dim objPassEncoder As New PasswordEncoder.pwdEncode

            'read login from local file
            If File.Exists("up.txt") Then
                Using objReader As StreamReader = File.OpenText("up.txt")
                    ' up.txt holds two lines, the encoded username and then the encoded password,
                    ' in the same order they are written below.
                    Dim sLine As String = objReader.ReadLine()
                    _strUsername = objPassEncoder.DecryptWithByteArray(sLine)
                    sLine = objReader.ReadLine()
                    _strPassword = objPassEncoder.DecryptWithByteArray(sLine)
                End Using
            Else
            End If

            'login to API
            SS_Login()
            RASAPI_Login()

            If LoginToken = "" Then
                ' Jumping to the Catch skips the refresh, the save and the hiding of gbLogin, so
                ' credentials that fail are never written to up.txt.
                Throw New Exception()
            End If

            RefreshcbRetrieves()
            RefreshcbSends()

            'save login to local file
            If File.Exists("up.txt") Then
            Else
                ' The file is written only when it is absent, so an existing up.txt is never
                ' overwritten. Remove_Encrypted_Passwords deletes it to allow new credentials to
                ' be saved.
                Dim encUsername As String = objPassEncoder.EncryptWithByteArray(_strUsername)
                Dim encPassword As String = objPassEncoder.EncryptWithByteArray(_strPassword)
                Using objWriter As New StreamWriter("up.txt")
                    objWriter.WriteLine(encUsername)
                    objWriter.WriteLine(encPassword)
                End Using
            End If

            gbLogin.Visible = False

        Catch ex As Exception
            MyMessageBox.ShowBox("Firm username/password was not correct" + vbCrLf + "Or connection to LORVIRO database is down")
        End Try

        PleaseWait.Hide()
    End Sub


    ''' <summary>
    ''' This handler has no Handles clause, so it runs only if it is attached with AddHandler.
    ''' </summary>
    Private Sub btnFirmLogin_Click(sender As Object, e As EventArgs)
        Firm_Login()
    End Sub

    Private Sub RefreshcbSends()
        Try
            Cursor.Current = Cursors.WaitCursor
            Dim r As New RASAPIInteract

            ' Unlike RefreshcbRetrieves, this method logs in by itself when no token is held. It
            ' does not set RASAPI_LoggedIn, though.
            If LoginToken = "" Then
                LoginToken = r.APILogin(_strUsername, _strPassword).tokenString
            End If

            SendList = r.ClientSends(LoginToken)
            cbSends.Items.Clear()

            If SendList.Count = 0 Then
                cbSends.Items.Add("No Pending Clients")
            Else
                cbSends.Items.Add("Select a Pending Client ...")

                For Each client As RASAPIData.clientData In SendList
                    cbSends.Items.Add(client.id + " - " + client.companyName)
                Next
            End If

            cbSends.SelectedIndex = 0

        Catch ex As Exception
        End Try

        Cursor.Current = Cursors.Default

    End Sub

    Private Sub btnRefreshcbSends_Click(sender As Object, e As EventArgs) Handles btnRefreshcbSends.Click
        If RASAPI_LoggedIn Then
            RefreshcbSends()
        End If
    End Sub

    ''' <summary>
    ''' Uses the same string match as cbRetrieves_Change, so picking a send client overwrites any ID
    ''' and password taken from the retrieve box.
    ''' </summary>
    Private Sub cbSends_Change(sender As Object, e As EventArgs) Handles cbSends.SelectedIndexChanged

        Dim SendSelection As String = CStr(cbSends.SelectedItem)

        For Each client As RASAPIData.clientData In SendList
            If SendSelection = client.id + " - " + client.companyName Then
                username.Text = client.id
                password.Text = client.password
            End If
        Next
    End Sub

    Private Sub LoginToolStripMenuItem_Click(sender As Object, e As EventArgs)

        If File.Exists("up.txt") Then
            Firm_Login()
        Else
            ' With no saved credentials, the third tab is shown so that they can be entered there.
            tabGlobalRASControl.SelectedIndex = 2
        End If
    End Sub

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click
        FirmLogin.ShowForm()
    End Sub
    Private Sub ShowFullStatusBox(sender As Object, e As EventArgs) Handles statusBox.DoubleClick
        ShowAllStatusBox.ShowBox(statusBox.Text)
    End Sub
#End Region
#Region "Secure Send"
    ''' <summary>
    ''' Setting Visible on a TabPage does not hide its tab header, so the page is also removed from
    ''' the tab control's Controls.
    ''' </summary>
    Private Sub HostedToolStripDown()
        Instructions.Visible = False
        btnRASMgmt.Visible = False
        txtRASMgmt.Visible = False
        btnSupportTicket.Visible = False
        txtSupportTicket.Visible = False
        tabGlobalDesktopSharing.Visible = False
        tabGlobalRASControl.Controls.Remove(tabGlobalDesktopSharing)
        TaskMgr.Visible = False
        Explore_Tool_Folder.Visible = False
        UpdateToolStripMenuItem.Visible = False
    End Sub

    Private Sub btnSecureSend_Click(sender As Object, e As EventArgs) Handles btnSecureSend.Click
        If cbSRClientList.Text <> "Select a Pending Client ..." Then
            ClearMessageBox()
            SendFiles()
        Else
            MyMessageBox.ShowBox("Select a client from the drop down menu")
        End If
    End Sub

    ''' <summary>
    ''' Does nothing when lvSecureSend is empty. Both logs get the diagnostics header and the client
    ''' ID. The item paths are then sent to SR_secureUploadUrls, and each returned URL is uploaded
    ''' from the matching item's Tag. The Finally block writes the count, and if any file went up it
    ''' notifies and ships both logs.
    ''' </summary>
    Private Sub SendFiles()

        Dim NumFilesUploaded As Integer = 0

        If lvSecureSend.Items.Count > 0 Then

            Dim senderLog As StreamWriter = Nothing
            Dim senderLastLog As StreamWriter = Nothing

            Try
                ' AppendText creates either file if it is missing. sender.SR.log keeps growing
                ' across runs, while sender.SR.last.log is deleted after a successful send, so it
                ' holds only one run.
                senderLog = File.AppendText(My.Application.Info.DirectoryPath + "\sender.SR.log")
                senderLastLog = File.AppendText(My.Application.Info.DirectoryPath + "\sender.SR.last.log")

                ' MakeDiagsHeader fills DiagsHeader, which is then copied into both logs.
                MakeDiagsHeader()

                For Each s As String In DiagsHeader
                    senderLog.WriteLine(s)
                Next

                senderLog.WriteLine("")
                senderLog.WriteLine("ID: " + SRusername)
                senderLog.WriteLine("")

                For Each s As String In DiagsHeader
                    senderLastLog.WriteLine(s)
                Next

                senderLastLog.WriteLine("")
                senderLastLog.WriteLine("ID: " + SRusername)
                senderLastLog.WriteLine("")

                Cursor = Cursors.WaitCursor

                senderLog.WriteLine(DateTime.Now.ToString("MM/dd/yyyy  HH:mm:ss") + " SendLogin()")

                AddMessage(Message2)

                Dim listOfFiles As New List(Of String)

                For Each item As ListViewItem In lvSecureSend.Items
                    listOfFiles.Add(item.Text.Replace("\", "/"))
                Next

                senderLog.WriteLine(DateTime.Now.ToString("MM/dd/yyyy  HH:mm:ss") + " objDocuments.secureUploadUrlsSR()")
                senderLog.WriteLine("")
                senderLastLog.WriteLine("Files sent:")

                Dim objDocuments As New Documents()

                Dim listofS3UrlData As List(Of uploadFilesData) = objDocuments.SR_secureUploadUrls(strToken, listOfFiles.ToArray, SRusername)

                For Each s3file As uploadFilesData In listofS3UrlData
                    ' Upload keys use forward slashes, so they are turned back into backslashes
                    ' here to find the list item again. Each item's Text must be the relative path
                    ' that was sent, and its Tag must be the local file to read. For example,
                    ' "Tax\a.pdf" goes out as "Tax/a.pdf" and is matched back to "Tax\a.pdf" only,
                    ' never to an item whose text merely begins with it.
                    Dim LvItm As ListViewItem = lvSecureSend.FindItemWithText(s3file.s3path.Replace("/", "\"), True, 0, False)

                    ' The per-file Try logs a failed upload and moves on to the next URL, so
                    ' NumFilesUploaded counts only the uploads that succeeded. An item that was
                    ' not found leaves LvItm as Nothing, and the Tag access then fails inside this
                    ' Try.
                    Try
                        senderLog.WriteLine("Calling objDocuments.upload() for file: " + LvItm.Tag.ToString)
                        objDocuments.upload(s3file.s3url, LvItm.Tag.ToString)
                        AddMessage("Uploaded: " + LvItm.Tag.ToString)
                        senderLog.WriteLine(" Upload() Response: " + LvItm.Tag.ToString)
                        senderLastLog.WriteLine(LvItm.Tag.ToString)

                        NumFilesUploaded = NumFilesUploaded + 1
                    Catch ex As Exception
                        senderLog.WriteLine(ex)
                        senderLastLog.WriteLine(ex)
                    End Try
                    ' The item is removed after each attempt whether or not it succeeded, and the
                    ' Nothing check covers a URL whose path matched no item.
                    If LvItm IsNot Nothing Then LvItm.Remove()
                    lvSecureSend.Refresh()
                Next

            Catch ex As Exception
                senderLog.WriteLine(ex)
            Finally
                Cursor = Cursors.Default
                senderLog.WriteLine("Number of Files=" & NumFilesUploaded)
                senderLog.WriteLine("")
                senderLog.Close()
                senderLastLog.WriteLine("Number of Files=" & NumFilesUploaded)
                senderLastLog.WriteLine("")
                senderLastLog.Close()

                ' The notification and the log shipping happen only when at least one file was
                ' uploaded. Otherwise only the failure messages are added.
                If NumFilesUploaded > 0 Then
                    AddMessage("Upload(s) Complete")
                    AddMessage("Number of Files=" & NumFilesUploaded)
                    Dim docs As New Documents
                    docs.SR_sendLorviroNotification(SRusername)
                    'Now send to client @ support
                    AxRAClient1.Username = SRusername
                    ' The full log and then the last-run log are sent one after another, and each
                    ' waits on rsyncProcessing before the next step.
                    AxRAClient1.SendFile(My.Application.Info.DirectoryPath + "\sender.SR.log")
                    rsyncProcessing = True
                    While rsyncProcessing
                        Application.DoEvents()
                    End While
                    AxRAClient1.SendFile(My.Application.Info.DirectoryPath + "\sender.SR.last.log")
                    rsyncProcessing = True
                    While rsyncProcessing
                        Application.DoEvents()
                    End While
                    'delete file locally
                    File.Delete(My.Application.Info.DirectoryPath + "\sender.SR.last.log")
                Else
                    AddMessage("Upload Issue")
                    AddMessage("Number of Files=0")
                End If
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Uses strToken rather than LoginToken. An empty result leaves the previous entries and
    ''' selection in cbSRClientList as they were, and any exception is swallowed.
    ''' </summary>
    Private Sub FillSRClientList()
        Try
            Dim objDocuments As New Documents
            Dim LVstring As String

            'get a list of retrieve/send pending clients from the API
            FullClientList = objDocuments.SR_ListofClients(strToken)

            If FullClientList.Count = 0 Then
            Else
                cbSRClientList.Items.Clear()
                cbSRClientList.Items.Add("Select a Pending Client ...")

                For Each client As Client In FullClientList
                    LVstring = client.ID.ToString + " - " + client.CompanyName
                    cbSRClientList.Items.Add(LVstring)
                Next

                ' Selecting the placeholder raises cbSRClientList_Change, which matches no client
                ' and leaves SRusername unchanged.
                cbSRClientList.SelectedIndex = 0
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub cbSRClientList_Change(sender As Object, e As EventArgs) Handles cbSRClientList.SelectedIndexChanged

        Dim SelectedClient As String = CStr(cbSRClientList.SelectedItem)

        Try
            For Each client As Client In FullClientList

                ' ID is numeric here, so the display text is built with ToString; for example ID 7
                ' with company "Acme" gives "7 - Acme".
                If SelectedClient = client.ID.ToString + " - " + client.CompanyName Then
                    SRusername = client.ID.ToString
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnSelect_Click(sender As Object, e As EventArgs) Handles btnSelect.Click

        Dim CurrentTN As TreeNode

        ' tvSelected decides which tree's selected node is added to the upload list.
        If tvSelected = "Favorites" Then
            CurrentTN = tvFavorites.SelectedNode
        Else
            CurrentTN = tvAll.SelectedNode
        End If

        AddTreeNodeToSecureSend(CurrentTN, lvSecureSend, iconList)
    End Sub

    ''' <summary>
    ''' Copies each .qbw file directly inside TheFolder whose last write time is later than the last
    ''' transfer recorded for FlagName and gUser. The copies go into a subfolder named by the
    ''' current time in yyyy_MM_dd_HHmm form, and subfolders are not searched. Any error ends the
    ''' scan silently.
    ''' </summary>
    Sub CheckForLiveFiles(TheFolder As String, FlagName As String)

        Dim r As New RASAPIInteract

        Try
            Dim timestampFolder As String
            Dim LastSync As Date
            Dim fileName As String
            Dim LastTimeClosed As Date
            Dim timestamp As String
            Dim TimeSinceLastSync As Object

            LastSync = r.LastDateTimeofDirection(FlagName, gUser)
            ' The timestamp is taken once, so every copy from one call lands in the same folder,
            ' and calls made within the same minute share it too.
            timestamp = Date.Now.ToString("yyyy_MM_dd_HHmm")
            timestampFolder = Path.Combine(TheFolder, timestamp)

            For Each fileFullPath As String In Directory.GetFiles(TheFolder, "*.qbw")
                ' Extract just the file name with extension
                fileName = Path.GetFileName(fileFullPath)

                'what is last write time for this file
                LastTimeClosed = File.GetLastWriteTime(fileFullPath)

                'check if last write to QB file was made after last transfer
                TimeSinceLastSync = DateDiff(DateInterval.Second, LastSync, LastTimeClosed)

                ' A positive difference means the file was written after LastSync; for example a
                ' LastSync of 10:00:00 and a write at 10:05:30 give 330, so the file is copied.
                ' Equal or earlier times are skipped. The folder is only created for the first
                ' file that qualifies, so a scan with no changes creates nothing.
                If TimeSinceLastSync > 0 Then
                    'Create folder for backup if not exists
                    If Not Directory.Exists(timestampFolder) Then
                        MakeFolder(timestampFolder)
                    End If
                    CopyFileIfNotExists(fileFullPath, Path.Combine(timestampFolder, fileName))
                End If
            Next

        Catch ex As Exception
        End Try

    End Sub
#End Region

End Class
