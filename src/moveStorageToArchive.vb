''' <summary>
''' Moves files from StorageDir into ArchiveDir through its FileMover base, with no FromFilter of
''' its own.
''' </summary>
Friend Class moveStorageToArchive
    Inherits FileMover

    Protected Overrides Sub SetFolders()
        FromDir = StorageDir
        ToDir = ArchiveDir
    End Sub
End Class
