''' <summary>
''' My Data: the transfer folder as the sends see it, and the storage folder beside it.
''' </summary>
Friend Class moveStorage
    Inherits FileMover

    Protected Overrides Sub SetFolders()
        FromDir = gDirectory
        ToDir = StorageDir
        ' The same filter the sends use.
        FromFilter = If(gFilesToSend = "QBWs only", "*.qbw", "*")
    End Sub
End Class
