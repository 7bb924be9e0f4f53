''' <summary>
''' Moves files from gDirectory into ArchiveDir by filling in the two folders its FileMover base
''' works between.
''' </summary>
Friend Class moveArchive
    Inherits FileMover

    Protected Overrides Sub SetFolders()
        FromDir = gDirectory
        ToDir = ArchiveDir
    End Sub
End Class
