Imports System.IO

''' <summary>
''' Two folders side by side: the chosen files move from one to the other and back.
''' moveStorage, moveArchive, moveStorageToArchive and moveBackup only say which folders.
''' </summary>
Friend Class FileMover
    Inherits System.Windows.Forms.Form

    Protected FromDir As String
    Protected ToDir As String
    ' Which files of FromDir are listed.
    Protected FromFilter As String = "*"

    ' Sets FromDir, ToDir and FromFilter from the globals each time the lists are read.
    Protected Overridable Sub SetFolders()
    End Sub

    Public Sub Start()
        RefreshFileLists()
        Me.Show()
    End Sub

    Public Sub RefreshFileLists()
        SetFolders()
        FillList(lstFrom, FromDir, FromFilter)
        FillList(lstTo, ToDir, "*")
    End Sub

    ' Lists the names of the top-level files; a missing folder gives an empty list.
    Friend Shared Sub FillList(list As ListBox, folder As String, pattern As String)
        list.Items.Clear()
        If Directory.Exists(folder) Then
            For Each f As String In Directory.GetFiles(folder, pattern)
                list.Items.Add(Path.GetFileName(f))
            Next
        End If
    End Sub

    Protected Overridable Sub MoveTo(name As String)
        MoveFilesWithWildCard(FromDir, ToDir, name)
    End Sub

    Private Sub btnMoveTo_Click(sender As Object, e As EventArgs) Handles btnMoveTo.Click
        For Each name As String In lstFrom.SelectedItems
            MoveTo(name)
        Next
        RefreshFileLists()
    End Sub

    Private Sub btnMoveBack_Click(sender As Object, e As EventArgs) Handles btnMoveBack.Click
        For Each name As String In lstTo.SelectedItems
            MoveFilesWithWildCard(ToDir, FromDir, name)
        Next
        RefreshFileLists()
    End Sub

    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
        For Each name As String In lstFrom.SelectedItems
            RunThis(FromDir & "\" & name)
        Next
        For Each name As String In lstTo.SelectedItems
            RunThis(ToDir & "\" & name)
        Next
    End Sub

    ' Choosing in one list clears the choice in the other, so Open acts on one side only.
    Private Sub lstFrom_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstFrom.SelectedIndexChanged
        If lstFrom.SelectedIndex >= 0 Then lstTo.ClearSelected()
    End Sub

    Private Sub lstTo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstTo.SelectedIndexChanged
        If lstTo.SelectedIndex >= 0 Then lstFrom.ClearSelected()
    End Sub
End Class
