Imports System.IO

''' <summary>
''' The backup folder beside the transfer folder: restore copies backup files back, Archive All
''' empties the backup into the archive so the next send makes a fresh backup copy.
''' </summary>
Friend Class moveBackup
    Inherits FileMover

    Protected Overrides Sub SetFolders()
        FromDir = BackupDir
        ToDir = gDirectory
    End Sub

    ' A restore copies, so the backup keeps its files; the backup files are read-only, the copies must not be.
    Protected Overrides Sub MoveTo(name As String)
        CopyFilesWithWildCard(FromDir, ToDir & "\", name)
        File.SetAttributes(ToDir & "\" & name, FileAttributes.Normal)
    End Sub

    Public Sub ArchiveAll()
        UnMarkReadOnly(BackupDir)
        MoveFilesWithWildCard(BackupDir, ArchiveDir, "*.*")
    End Sub

    Public Sub btnArchiveAll_Click(sender As Object, e As EventArgs) Handles btnArchiveAll.Click
        ArchiveAll()
        RefreshFileLists()
    End Sub
End Class
