''' <summary>
''' Lists the files of one folder and opens the chosen one.
''' openfileReviewDir and openfileTransferDir only say which folder.
''' </summary>
Friend Class FileOpener
    Inherits System.Windows.Forms.Form

    Protected Overridable Function Folder() As String
        Return ""
    End Function

    Public Sub Start()
        FileMover.FillList(lstFiles, Folder(), "*")
        Me.Show()
    End Sub

    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click, lstFiles.DoubleClick
        RunThis(Folder() & "\" & lstFiles.SelectedItem)
    End Sub
End Class
