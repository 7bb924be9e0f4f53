' Stand-in for the web API server that TransferTool's RASAPIInteract (src/RASAPIInteract.vb) talks to.
' Not part of TransferTool. Run: ApiServer.exe [PORT] (default 5080); listens on http://127.0.0.1:PORT/ and
' answers one request at a time until killed. Flags live in the stand-in storage (StubStorage, folder
' "flags\CLIENTID"), so every process sees the same flags and a restarted server keeps them; tokens are kept
' in memory. Routes (JSON bodies and answers):
'   GET  /flags/USER/FLAG          -> 0 or 1 (0 until set)
'   PUT  /flags/USER/FLAG  body 1  -> null
'   GET  /flags/USER/FLAG/lastset  -> "time the flag was last set to 1" (0001-01-01T00:00:00 if never)
'   POST /login  {"username":..,"password":..} -> {"tokenString":..}, 401 for a wrong firm login
'   GET  /clients/retrieves (ClientTo, SendOnly or FirmToOffice at 1), /clients/sends (FirmFrom at 1),
'        header Authorization: Bearer TOKEN -> [{"id":..,"companyName":..,"password":..}], 401 for an unknown token
Imports System.Globalization
Imports System.Net
Imports Newtonsoft.Json

Module ApiServer
    Private ReadOnly Tokens As New HashSet(Of String)

    Sub Main(args As String())
        Dim port As String = If(args.Length > 0, args(0), "5080")
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("ApiServer listening on http://127.0.0.1:" & port & "/")
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Dim status As Integer = 200
            Dim reply As Object
            Try
                reply = Answer(ctx.Request, status)
            Catch ex As Exception
                status = 500
                reply = ex.Message
            End Try
            Console.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.Url.AbsolutePath & " -> " & status)
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(reply))
            ctx.Response.StatusCode = status
            ctx.Response.ContentType = "application/json"
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Loop
    End Sub

    Private Function Answer(req As HttpListenerRequest, ByRef status As Integer) As Object
        Dim parts As String() = req.Url.AbsolutePath.Trim("/"c).Split("/"c).Select(AddressOf Uri.UnescapeDataString).ToArray()
        Dim body As String = New StreamReader(req.InputStream, Text.Encoding.UTF8).ReadToEnd()
        Dim route As String = req.HttpMethod & " " & parts(0) & " " & parts.Length

        Select Case route
            Case "GET flags 3"
                Return ReadFlag(parts(2), parts(1))
            Case "PUT flags 3"
                Dim value As Integer = JsonConvert.DeserializeObject(Of Integer)(body)
                File.WriteAllText(FlagFile(parts(2), parts(1), ".txt"), value.ToString())
                If value = 1 Then File.WriteAllText(FlagFile(parts(2), parts(1), ".lastset"), Date.Now.ToString("o"))
                Return Nothing
            Case "GET flags 4"
                Dim lastSet As String = FlagFile(parts(2), parts(1), ".lastset")
                If Not File.Exists(lastSet) Then Return Date.MinValue
                Return Date.Parse(File.ReadAllText(lastSet), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
            Case "POST login 1"
                Dim login As Dictionary(Of String, String) = JsonConvert.DeserializeObject(Of Dictionary(Of String, String))(body)
                Dim firm As StubAccount = StubStorage.FindAccount("firm", login("username"))
                If firm Is Nothing OrElse firm.Password <> login("password") Then
                    status = 401
                    Return "The Username and/or Password is invalid."
                End If
                Dim token As String = Guid.NewGuid().ToString("N")
                Tokens.Add(token)
                Return New With {.tokenString = token}
            Case "GET clients 2"
                If Not Tokens.Contains(If(req.Headers("Authorization"), "").Replace("Bearer ", "")) Then
                    status = 401
                    Return "Unknown token."
                End If
                Dim flags As String() = If(parts(1) = "sends", {"FirmFrom"}, {"ClientTo", "SendOnly", "FirmToOffice"})
                Return StubStorage.Accounts().Where(Function(a) a.Kind = "client" AndAlso flags.Any(Function(f) ReadFlag(f, a.Id) = 1)) _
                    .Select(Function(a) New With {.id = a.Id, .companyName = a.Company, .password = a.Password}).ToList()
        End Select
        status = 404
        Return "No such route."
    End Function

    Private Function FlagFile(flag As String, user As String, extension As String) As String
        Return Path.Combine(StubStorage.Folder("flags", user), flag & extension)
    End Function

    Private Function ReadFlag(flag As String, user As String) As Integer
        Dim file As String = FlagFile(flag, user, ".txt")
        Return If(IO.File.Exists(file), CInt(IO.File.ReadAllText(file)), 0)
    End Function
End Module
