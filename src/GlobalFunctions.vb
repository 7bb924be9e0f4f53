Imports System.IO

''' <summary>
''' File, folder and process helpers the three tools share. Paths are built with backslashes, as the forms
''' build theirs; a destination may be given with or without a trailing backslash.
''' </summary>
Public Module GlobalFunctions

    Public Sub MakeFolder(ByVal TheFolder As String)
        Directory.CreateDirectory(TheFolder)
    End Sub

    Public Sub MarkReadOnly(ByVal TheFolder As String)
        SetReadOnly(TheFolder, True)
    End Sub

    Public Sub UnMarkReadOnly(ByVal TheFolder As String)
        SetReadOnly(TheFolder, False)
    End Sub

    Private Sub SetReadOnly(ByVal TheFolder As String, ByVal ReadOnlyOn As Boolean)
        If Not Directory.Exists(TheFolder) Then Exit Sub
        For Each f As String In Directory.GetFiles(TheFolder)
            Dim attributes As FileAttributes = File.GetAttributes(f) And Not FileAttributes.ReadOnly
            File.SetAttributes(f, If(ReadOnlyOn, attributes Or FileAttributes.ReadOnly, attributes))
        Next
    End Sub

    ''' <summary>Copies the matching top-level files; True when every copy succeeded.</summary>
    Public Function CopyFilesWithWildCard(ByVal Source As String, ByVal Destination As String, ByVal WildCard As String) As Boolean
        Return TransferFiles(Source, Destination, WildCard, False)
    End Function

    ''' <summary>Moves the matching top-level files, replacing files of the same name; True when every move succeeded.</summary>
    Public Function MoveFilesWithWildCard(ByVal Source As String, ByVal Destination As String, ByVal WildCard As String) As Boolean
        Return TransferFiles(Source, Destination, WildCard, True)
    End Function

    Private Function TransferFiles(ByVal Source As String, ByVal Destination As String, ByVal WildCard As String, ByVal MoveThem As Boolean) As Boolean
        TransferFiles = True
        If Not Directory.Exists(Source) Then Exit Function
        Destination = Destination.TrimEnd("\"c, "/"c)
        MakeFolder(Destination)
        For Each f As String In Directory.GetFiles(Source, WildCard)
            Dim target As String = Destination & "\" & Path.GetFileName(f)
            Try
                If File.Exists(target) Then
                    File.SetAttributes(target, FileAttributes.Normal)
                    If MoveThem Then File.Delete(target)
                End If
                If MoveThem Then File.Move(f, target) Else File.Copy(f, target, True)
            Catch ex As Exception
                TransferFiles = False
            End Try
        Next
    End Function

    Public Sub DeleteFilesWithWildCard(ByVal TheFolder As String, ByVal WildCard As String)
        If Not Directory.Exists(TheFolder) Then Exit Sub
        For Each f As String In Directory.GetFiles(TheFolder, WildCard)
            File.SetAttributes(f, FileAttributes.Normal)
            File.Delete(f)
        Next
    End Sub

    ''' <summary>The top-level files matching any of the "|"-separated patterns, e.g. "*.qbw|*.dat".</summary>
    Public Function GetFilesMultipleExt(ByVal TheFolder As String, ByVal WildCards As String) As String()
        Return WildCards.Split("|"c).SelectMany(Function(w) Directory.GetFiles(TheFolder, w)).Distinct().ToArray()
    End Function

    ''' <summary>True when a matching file is held open by another program.</summary>
    Public Function CheckFileLocks(ByVal TheFolder As String, ByVal WildCard As String) As Boolean
        If Not Directory.Exists(TheFolder) Then Return False
        Return Directory.GetFiles(TheFolder, WildCard).Any(Function(f) IsFileLocked(f))
    End Function

    Public Function IsFileLocked(ByVal FileName As String) As Boolean
        Try
            Using fs As New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.None)
            End Using
            Return False
        Catch ex As IOException
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Moves the files and subfolders of Source into Destination, merging folders that exist there, and
    ''' leaves the emptied Source in place. True on success.
    ''' </summary>
    Public Function MoveFolderWithSubfolders(ByVal Source As String, ByVal Destination As String) As Boolean
        Try
            Destination = Destination.TrimEnd("\"c, "/"c)
            If Not MoveFilesWithWildCard(Source, Destination, "*") Then Return False
            For Each subFolder As String In Directory.GetDirectories(Source)
                If Not MoveFolderWithSubfolders(subFolder, Destination & "\" & Path.GetFileName(subFolder)) Then Return False
                Directory.Delete(subFolder)
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub DeleteFolder(ByVal TheFolder As String)
        If Not Directory.Exists(TheFolder) Then Exit Sub
        For Each f As String In Directory.GetFiles(TheFolder, "*", SearchOption.AllDirectories)
            File.SetAttributes(f, FileAttributes.Normal)
        Next
        Directory.Delete(TheFolder, True)
    End Sub

    Public Sub CopyFileIfNotExists(ByVal Source As String, ByVal Destination As String)
        If Not File.Exists(Destination) Then File.Copy(Source, Destination)
    End Sub

    ''' <summary>A combo item such as "123 - Smith & Co" made into a name Windows accepts for a folder.</summary>
    Public Function SafeFolderName(ByVal Text As String) As String
        For Each c As Char In "\/:*?""<>|"
            Text = Text.Replace(c, "_"c)
        Next
        Return Text.Trim()
    End Function

    Public Function RemoveLeadingZeros(ByVal Text As String) As String
        Return Text.TrimStart("0"c)
    End Function

    Public Function GetAvailableDriveSpace(ByVal TheFolder As String) As String
        Try
            Return Format(New DriveInfo(Path.GetPathRoot(Path.GetFullPath(TheFolder))).AvailableFreeSpace / 1024 ^ 3, "0.00") & " GB"
        Catch ex As Exception
            Return "unknown"
        End Try
    End Function

    Public Function GetTheDate() As String
        Return Date.Now.ToString("MM/dd/yyyy")
    End Function

    Public Function GetTheTime() As String
        Return Date.Now.ToString("hh:mm:ss tt")
    End Function

    ''' <summary>Waits the given seconds while the windows keep painting.</summary>
    Public Sub myDelay(ByVal Seconds As Integer)
        Dim untilTime As Date = Date.Now.AddSeconds(Seconds)
        Do While Date.Now < untilTime
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    Public Function IsCAPSOn() As Boolean
        Try
            Return Control.IsKeyLocked(Keys.CapsLock)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>True when a TCP connection to the host and port opens within a few seconds.</summary>
    Public Function TestPort(ByVal Host As String, ByVal Port As String) As Boolean
        Try
            Using client As New Net.Sockets.TcpClient
                Dim attempt As IAsyncResult = client.BeginConnect(Host, CInt(Port), Nothing, Nothing)
                If Not attempt.AsyncWaitHandle.WaitOne(3000) Then Return False
                client.EndConnect(attempt)
                Return True
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Asks for a folder; "" when the user cancels.</summary>
    Public Function Browse() As String
        Using dialog As New FolderBrowserDialog
            If dialog.ShowDialog() = DialogResult.OK Then Return dialog.SelectedPath
        End Using
        Return ""
    End Function

    ''' <summary>Starts a program, or opens a folder or document with its program.</summary>
    Public Sub RunThis(ByVal Target As String)
        RunThisWithArgs(Target, "")
    End Sub

    Public Sub RunThisWithArgs(ByVal Program As String, ByVal Arguments As String)
        Try
            Process.Start(Program, Arguments)
        Catch ex As Exception
            MyMessageBox.ShowBox("Could not start " & Program)
        End Try
    End Sub

    Public Sub OpenWebPage(ByVal Address As String)
        RunThis(Address)
    End Sub

End Module
