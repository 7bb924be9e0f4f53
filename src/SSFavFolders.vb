Imports System.IO

' Edits folders.txt, the extra favourite folders of the client's Secure Send tree (tvFavoritesLoad).
Friend Class SSFavFolders
    Inherits System.Windows.Forms.Form

    Private Sub SSFavFolders_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The relative name resolves against the current working directory. A missing file leaves
        ' the list empty.
        If File.Exists("folders.txt") Then
            lstFolders.Items.AddRange(File.ReadAllLines("folders.txt"))
        End If
    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        ' Browse gives "" on cancel, so nothing is added then. The same folder can be added twice.
        Dim folder As String = Browse()
        If folder <> "" Then
            lstFolders.Items.Add(folder)
        End If
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        ' SelectedIndex is -1 when nothing is chosen.
        If lstFolders.SelectedIndex >= 0 Then
            lstFolders.Items.RemoveAt(lstFolders.SelectedIndex)
        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' Overwrites the whole file with the list's order. This happens before SSInitialize runs,
        ' so anything it reads from folders.txt sees the new lines.
        File.WriteAllLines("folders.txt", lstFolders.Items.Cast(Of String)())
        mainFormClient.SSInitialize()
        Me.Close()
    End Sub

End Class
