' Stand-in for the secure documents service library (RASLibrary). Not the real service: documents wait in
' the stand-in storage (StubStorage), client-to-firm uploads under secure\<client>\SS and firm-to-client
' uploads under secure\<client>\SR; logins check accounts.txt; notification e-mails are only recorded.
' An upload or download "url" is a file URI into that storage.
Namespace RASLibrary
    Public Class clientUpload
        Public ras_name As String
        Public org_name As String
    End Class

    Public Class loginData
        Public token As String
        Public client_uploads As New List(Of clientUpload)
    End Class

    Public Class clientRefreshData
        Public client_uploads As New List(Of clientUpload)
    End Class

    Public Class uploadFilesData
        Public s3path As String
        Public s3url As String
    End Class

    Public Class downloadFilesData
        Public s3path As String
        Public s3file As String
        Public s3url As String
    End Class

    Public Class Client
        Public ID As String
        Public CompanyName As String
    End Class

    Public Class Governance
        ' kind is "client" or "firm"; the token names the account it was given to.
        Public Function login(user As String, password As String, kind As String) As loginData
            Dim account As StubAccount = StubStorage.FindAccount(kind, user)
            If account Is Nothing Then Throw New Exception("User not authorized")
            If account.Password <> password Then Throw New Exception("The ID or password is not correct")
            Dim result As New loginData With {.token = Guid.NewGuid().ToString("N")}
            File.WriteAllText(Path.Combine(StubStorage.Folder("tokens"), result.token), kind & "|" & user)
            If kind = "firm" Then result.client_uploads = Documents.PendingUploads()
            Return result
        End Function
    End Class

    Public Class Documents
        ' Client side: the client's own uploads for the firm.
        Public Function SS_secureUploadUrls(token As String, paths As String()) As List(Of uploadFilesData)
            Return UploadUrls(Owner(token), "SS", paths)
        End Function

        Public Sub SS_sendRasNotification(user As String)
            StubStorage.AppendLog("notifications.log", "documents from client " & user & " for the firm")
        End Sub

        ' Firm side: the clients whose uploads wait, and their documents.
        Public Function SS_clientsUploadsRefresh(token As String) As clientRefreshData
            Owner(token)
            Return New clientRefreshData With {.client_uploads = PendingUploads()}
        End Function

        Public Function SS_secureDownloadUrls(token As String, client As String) As List(Of downloadFilesData)
            Owner(token)
            Return DownloadUrls(client, "SS")
        End Function

        Public Sub SS_deleteFile(token As String, client As String, record As downloadFilesData)
            Owner(token)
            File.Delete(New Uri(record.s3url).LocalPath)
        End Sub

        Public Sub SS_DeleteFromQ(token As String, client As String)
            Owner(token)
            Directory.Delete(StubStorage.Folder("secure", client, "SS"), True)
        End Sub

        ' Client side: what the firm sent to this client.
        Public Function SR_IsIDReady(token As String) As Boolean
            Return StubStorage.FindAccount("client", Owner(token)) IsNot Nothing
        End Function

        Public Function SR_secureDownloadUrls(token As String, client As String) As List(Of downloadFilesData)
            Owner(token)
            Return DownloadUrls(client, "SR")
        End Function

        Public Sub SR_deleteFile(token As String, client As String, record As downloadFilesData)
            Owner(token)
            File.Delete(New Uri(record.s3url).LocalPath)
        End Sub

        Public Sub SR_DeleteFromQ(token As String, client As String)
            Owner(token)
            Directory.Delete(StubStorage.Folder("secure", client, "SR"), True)
        End Sub

        ' Firm side: documents for one client.
        Public Function SR_secureUploadUrls(token As String, paths As String(), client As String) As List(Of uploadFilesData)
            Owner(token)
            Return UploadUrls(client, "SR", paths)
        End Function

        Public Sub SR_sendLorviroNotification(client As String)
            StubStorage.AppendLog("notifications.log", "documents from the firm for client " & client)
        End Sub

        Public Function SR_ListofClients(token As String) As List(Of Client)
            Owner(token)
            Return StubStorage.Accounts().Where(Function(a) a.Kind = "client").Select(Function(a) New Client With {.ID = a.Id, .CompanyName = a.Company}).ToList()
        End Function

        Public Function upload(url As String, localFile As String) As String
            Dim target As String = New Uri(url).LocalPath
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(localFile, target, True)
            Return "OK"
        End Function

        Public Sub download(url As String, localFile As String)
            File.Copy(New Uri(url).LocalPath, localFile, True)
        End Sub

        Friend Shared Function PendingUploads() As List(Of clientUpload)
            Return StubStorage.Accounts().Where(Function(a) a.Kind = "client" AndAlso Directory.GetFiles(StubStorage.Folder("secure", a.Id, "SS"), "*", SearchOption.AllDirectories).Length > 0) _
                .Select(Function(a) New clientUpload With {.ras_name = a.Id, .org_name = a.Company}).ToList()
        End Function

        ' The account a token was given to; a token the service never gave is refused.
        Private Shared Function Owner(token As String) As String
            Dim file As String = Path.Combine(StubStorage.Folder("tokens"), If(token, ""))
            If token = "" OrElse Not IO.File.Exists(file) Then Throw New Exception("User not authorized")
            Return IO.File.ReadAllText(file).Split("|"c)(1)
        End Function

        ' The path echoes the one given; the url points at where it is kept.
        Private Shared Function UploadUrls(client As String, box As String, paths As String()) As List(Of uploadFilesData)
            Dim folder As String = StubStorage.Folder("secure", client, box)
            Return paths.Select(Function(p) New uploadFilesData With {.s3path = p, .s3url = New Uri(Path.Combine(folder, p.TrimStart("/"c))).AbsoluteUri}).ToList()
        End Function

        ' s3path + s3file rebuild the uploaded path: "/Tax/" and "a.pdf" for "Tax/a.pdf".
        Private Shared Function DownloadUrls(client As String, box As String) As List(Of downloadFilesData)
            Dim folder As String = StubStorage.Folder("secure", client, box)
            Return Directory.GetFiles(folder, "*", SearchOption.AllDirectories).Select(Function(f) New downloadFilesData With {
                .s3path = "/" & String.Join("", Path.GetDirectoryName(f).Substring(folder.Length).TrimStart("/"c).Split("/"c).Where(Function(d) d <> "").Select(Function(d) d & "/")),
                .s3file = Path.GetFileName(f), .s3url = New Uri(f).AbsoluteUri}).ToList()
        End Function
    End Class
End Namespace
