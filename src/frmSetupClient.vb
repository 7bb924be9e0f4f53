' Edits and saves a four-line client settings file kept beside the executable: user ID, data
' folder, a files-to-send choice and a port. ShowBox reads the file into the text boxes and
' selects one item in each list, or the first items when the file is missing. The save button
' relies on those selections, writes the file, creates the folder and restarts the application.
' The browse and folder buttons only change the folder text.
Imports System.IO

Partial Friend Class frmSetupClient

    Inherits System.Windows.Forms.Form

    Private Sub btnSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSave.Click
        Dim cfgFile As String
        If (user.Text = "") Then
            MyMessageBox.ShowBox("You must put in the User ID")
            Exit Sub
        End If


        ' Forward slashes become backslashes before the path is saved and the folder is created.
        directory.Text = Replace(directory.Text, "/", "\")

        user.Text = GlobalFunctions.RemoveLeadingZeros(user.Text)
        cfgFile = My.Application.Info.DirectoryPath & "\" & mGlobals.ConfigFileName
        ' CreateText replaces any existing file, so all four lines are rewritten on each save.
        Using outputFile As StreamWriter = File.CreateText(cfgFile)
            outputFile.WriteLine(user.Text)
            outputFile.WriteLine(directory.Text)
            ' Both lists need a selected item here; ShowBox always selects one in each.
            outputFile.WriteLine(ListFilesToSend.SelectedItem.ToString())
            outputFile.WriteLine(ListPort.SelectedItem.ToString())
        End Using

        ' The folder is created only after the file is closed.
        Call GlobalFunctions.MakeFolder(directory.Text)

        ' The whole application restarts here, so nothing after this call runs in the form.
        Application.Restart()

    End Sub

    Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    Sub ShowBox()
        Dim cfgFile As String
        Dim configFile As StreamReader
        Dim confline As String

        If (mGlobals.ConfigFileName = "bzmainremote.cfg") Then
            Me.Text = "RAS Primary Setup"

        End If
        cfgFile = My.Application.Info.DirectoryPath & "\" & mGlobals.ConfigFileName
        If File.Exists(cfgFile) Then
            configFile = File.OpenText(cfgFile)

            Using configFile
                user.Text = configFile.ReadLine()
                directory.Text = configFile.ReadLine()
                ' ReadLine returns Nothing at end of file, which VB compares as an empty string,
                ' so a short file still selects index 0.
                confline = configFile.ReadLine()
                If (confline = "QBWs only") Then
                    ListFilesToSend.SetSelected(1, True)
                Else
                    ListFilesToSend.SetSelected(0, True)
                End If

                confline = configFile.ReadLine()
                If (confline = "9000") Then
                    ListPort.SetSelected(0, True)
                End If
                If (confline = "9001") Then
                    ListPort.SetSelected(1, True)
                End If
                If (confline = "9006") Then
                    ListPort.SetSelected(2, True)
                End If
                ' Any other value, including a missing line, selects the first port.
                If (ListPort.SelectedIndex < 0) Then
                    ListPort.SetSelected(0, True)
                End If
            End Using


        Else
            ListPort.SetSelected(0, True)
            ListFilesToSend.SetSelected(0, True)

        End If
        ' Shows the form without blocking the caller.
        MyBase.Show()
    End Sub


    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Dim dir As String = GlobalFunctions.Browse()
        ' An empty result from Browse leaves the current folder unchanged.
        If dir.Length > 0 Then
            Me.directory.Text = dir
        End If
    End Sub


    Private Sub btnMakeSubfolder_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnMakeSubfolder.Click
        ' The button works once per form, so the subfolder name cannot be appended twice.
        btnMakeSubfolder.Enabled = False
        ' A drive root such as "D:\" gives "D:\Accounting Data"; "D:\Data" gives
        ' "D:\Data\Accounting Data".
        If (Strings.Right(directory.Text, 2) = ":\") Then
            directory.Text = directory.Text & "Accounting Data"
        Else
            directory.Text = directory.Text & "\Accounting Data"
        End If


    End Sub


    Private Sub btnUseUsersFolder_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnUseUsersFolder.Click

        directory.Text = "C:\Users\Public\Documents\Intuit\QuickBooks\Company Files"

    End Sub



End Class
