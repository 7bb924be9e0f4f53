' A setup form keeps a two-line config file beside the executable: a "RAS Folder=" line followed
' by a port line. ShowBox loads any saved values into the fields, or selects the first port, and
' then shows the form. Save writes both lines, creates three subfolders under the folder and
' restarts the application.
Imports System.IO
Imports VB = Microsoft.VisualBasic

Friend Class frmSetupFirm
    Inherits System.Windows.Forms.Form

    Private Sub btnSave_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles btnSave.Click
        Dim cfg_file As String

        ' Forward slashes become backslashes, so the saved path and the subfolder paths use one
        ' separator.
        RASFolderField.Text = Replace(RASFolderField.Text, "/", "\")
        cfg_file = My.Application.Info.DirectoryPath & "\acremote.cfg"
        Using SR As StreamWriter = File.CreateText(cfg_file)
            SR.WriteLine("RAS Folder=" & RASFolderField.Text)
            SR.WriteLine(ListPort.SelectedItem.ToString)
        End Using
        RASFolder = RASFolderField.Text
        ' A drive root loses its trailing backslash, so "D:\" becomes "D:" and "D:" & "\backup"
        ' gives "D:\backup" rather than "D:\\backup".
        If Microsoft.VisualBasic.Right(RASFolder, 2) = ":\" Then RASFolder = VB.Left(RASFolder, Len(RASFolder) - 1)

        MakeFolder(RASFolder & "\backup")
        MakeFolder(RASFolder & "\review")
        MakeFolder(RASFolder & "\work")
        Application.Restart()
    End Sub

    Private Sub btnCancel_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Dim sSelDirectory As String
        sSelDirectory = Browse()
        If sSelDirectory.Length > 0 Then
            RASFolderField.Text = sSelDirectory
        End If
    End Sub

    Public Sub ShowBox()
        If File.Exists(My.Application.Info.DirectoryPath & "\acremote.cfg") Then 'acremote.cfg
            Dim cfg_file As String
            cfg_file = My.Application.Info.DirectoryPath & "\acremote.cfg"
            Using SR As StreamReader = File.OpenText(cfg_file)
                Dim rasFolderLine As String = SR.ReadLine
                ' Takes everything after the prefix by length: "RAS Folder=C:\ras" has 17
                ' characters, and 17 - 11 = 6 gives "C:\ras".
                RASFolderField.Text = Microsoft.VisualBasic.Right(rasFolderLine, Len(rasFolderLine) - Len("RAS Folder="))
                Dim ListPortString = SR.ReadLine
                ' A saved port that is not one of the three items, or no port line, selects the
                ' first item, as when there is no file, so Save always has a port to write.
                If ListPortString = "9000" Then ListPort.SetSelected(0, True)
                If ListPortString = "9001" Then ListPort.SetSelected(1, True)
                If ListPortString = "9006" Then ListPort.SetSelected(2, True)
                If ListPort.SelectedIndex < 0 Then ListPort.SetSelected(0, True)
            End Using
        Else
            ListPort.SetSelected(0, True)
        End If

        ' The form is shown only after the fields are filled, so it opens with the saved values.
        Me.Show()
    End Sub
End Class
