Imports System.IO

''' <summary>
''' The Select Transfer Files screen: the chosen files are copied into the transfer folder.
''' </summary>
Friend Class selectFiles
    Inherits System.Windows.Forms.Form

    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        ' The file picker is the one modal window here: it is the choice itself.
        Using dlg As New OpenFileDialog()
            dlg.Multiselect = True
            If dlg.ShowDialog() = DialogResult.OK Then
                lstFiles.Items.AddRange(dlg.FileNames)
            End If
        End Using
    End Sub

    Private Sub btnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click
        For Each f As String In lstFiles.Items
            File.Copy(f, gDirectory & "\" & Path.GetFileName(f), True)
        Next
        lstFiles.Items.Clear()
    End Sub
End Class
