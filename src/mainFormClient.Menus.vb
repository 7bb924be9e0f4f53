' Handles the main client form's menu and button clicks: maintenance of the files under
' gDirectory, opening user-specific web pages with gUser appended, and opening the file selected
' in the documents tree. Restore and reconfigure share the NoClick flag and run only while it is
' 0; otherwise they refuse with a transfer-in-progress message.
Partial Class mainFormClient
    Inherits System.Windows.Forms.Form

    Private Enum SpecialNodeFolders
        Desktop
        Favorites = 6
        MyDocuments = 5
    End Enum
    Public Sub Fix_File_Permissions_Click(eventSender As Object, eventArgs As EventArgs) Handles Fix_File_Permissions.Click
        ' The path is wrapped in literal quotes so a gDirectory with spaces stays one argument;
        ' for example, C:\Data gives "C:\Data\*.*" /grant everyone:F, full control for Everyone.
        Call RunThisWithArgs("icacls.exe", """" & gDirectory & "\*.*"" /grant everyone:F")
        MyMessageBox.ShowBox("File Permissions Set")
    End Sub
    Public Sub DeleteTLGsToolStripMenuItem_Click(eventSender As Object, eventArgs As EventArgs) Handles DeleteTLGsToolStripMenuItem.Click
        Call DeleteFilesWithWildCard(gDirectory, "*.tlg")
        MyMessageBox.ShowBox("TLGs Deleted")
    End Sub
    Public Sub Login_Click(eventSender As Object, eventArgs As EventArgs) Handles Login.Click
        OpenWebPage("https://clients.portal.example/ClientsAndFirms/Clients/LoginPage/" & gUser)
    End Sub
    Public Sub RestoreFromBackup_Click(eventSender As Object, eventArgs As EventArgs) Handles RestoreFromBackup.Click
        ' A nonzero NoClick blocks the restore so it cannot overlap a running transfer.
        If NoClick = 0 Then
            moveBackup.Start()
        Else
            MyMessageBox.ShowBox("You can not use this utility" & vbLf &
                                  "while a transfer is in progress")
        End If
    End Sub
    Public Sub UpdateToolStripMenuItem_Click(eventSender As Object, eventArgs As EventArgs) Handles UpdateToolStripMenuItem.Click
        OpenWebPage("https://clients.portal.example/ClientsAndFirms/Clients/UpdateTool/" & gUser)
    End Sub
    Private Sub ShowFullStatusBox(sender As Object, e As EventArgs) Handles statusBox.DoubleClick
        ShowAllStatusBox.ShowBox(statusBox.Text)
    End Sub
    Private Sub SearchToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SearchToolStripMenuItem.Click
        searchFiles.Show()
    End Sub
    Private Sub ReconfigureToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReconfigureToolStripMenuItem.Click
        If NoClick = 0 Then
            frmSetupClient.ShowBox()
        Else
            MyMessageBox.ShowBox("You can not use this utility" & vbLf &
                                "while a transfer is in progress")
        End If
    End Sub
    Private Sub btnMyDocuments_Click(sender As Object, e As EventArgs) Handles btnMyDocuments.Click
    End Sub
    Private Sub btnSecureRetrieve_Click(sender As Object, e As EventArgs) Handles btnSecureRetrieve.Click
        ' An empty password box stops the retrieval before anything is cleared or received.
        If password.Text = "" Then
            MyMessageBox.ShowBox("Please enter a password")
        Else
            ' The message area is cleared before ReceiveFiles starts.
            Call ClearMessageBox()
            Call ReceiveFiles()
        End If

    End Sub
    Private Sub btnOpenLeftSide_Click(sender As Object, e As EventArgs) Handles btnOpenLeftSide.Click
        ' Opens files on the left side
        Dim t As TreeNode = tvMyDocuments.SelectedNode
        Const s As String = "\"
        Try
            Dim temp As Object
            ' The first segment of the node path picks the base folder: Downloads\a.pdf opens
            ' %USERPROFILE%\Downloads\a.pdf, while Work\b.doc opens %USERPROFILE%\My
            ' Documents\Work\b.doc.
            If Split(t.FullPath.ToString, s)(0) = "Downloads" Then
                temp = System.Environment.GetEnvironmentVariable("USERPROFILE") & "\" & t.FullPath
            Else
                temp = System.Environment.GetEnvironmentVariable("USERPROFILE") & "\My Documents\" & t.FullPath
            End If
            Process.Start(temp)
        Catch ex As Exception
        End Try
    End Sub

End Class
