''' <summary>
''' Gives its FileOpener base ReviewDir as the folder to open files from.
''' </summary>
Friend Class openfileReviewDir
    Inherits FileOpener

    Protected Overrides Function Folder() As String
        Return ReviewDir
    End Function
End Class
