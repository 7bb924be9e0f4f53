''' <summary>
''' Gives its FileOpener base WorkDir as the folder to open files from, while the movers use
''' gDirectory.
''' </summary>
Friend Class openfileTransferDir
    Inherits FileOpener

    Protected Overrides Function Folder() As String
        Return WorkDir
    End Function
End Class
