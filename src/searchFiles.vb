Imports System.IO

''' <summary>
''' Finds the files of the transfer folder and its subfolders whose name contains the text.
''' </summary>
Friend Class searchFiles
    Inherits System.Windows.Forms.Form

    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        lstResults.Items.Clear()
        If Directory.Exists(gDirectory) Then
            For Each f As String In Directory.GetFiles(gDirectory, "*", SearchOption.AllDirectories)
                ' Names are compared without regard to case, as Windows does.
                If InStr(Path.GetFileName(f), txtSearch.Text, CompareMethod.Text) > 0 Then
                    lstResults.Items.Add(f)
                End If
            Next
        End If
    End Sub

    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click, lstResults.DoubleClick
        RunThis(lstResults.SelectedItem)
    End Sub
End Class
