Imports System.Net
Imports Newtonsoft.Json

' Client of the TransferTool web API at My.Settings.APIBaseAddress: JSON over HTTP.
'   GET  flags/USER/FLAG           -> 0 or 1
'   PUT  flags/USER/FLAG  body 1   (sets the flag)
'   GET  flags/USER/FLAG/lastset   -> "date the flag was last set to 1" (0001-01-01 if never)
'   POST login  body {"username":..,"password":..} -> {"tokenString":..}
'   GET  clients/retrieves, clients/sends  (header Authorization: Bearer TOKEN) -> [{"id":..,"companyName":..,"password":..}]
' A failed call (connection or HTTP error status) throws a WebException.
Public Class RASAPIInteract

    Public Function GetFlag(flag As String, user As String) As Integer
        Return JsonConvert.DeserializeObject(Of Integer)(Send(FlagPath(flag, user)))
    End Function

    Public Sub SetFlag(flag As String, user As String, value As Integer)
        Send(FlagPath(flag, user), "PUT", value)
    End Sub

    Public Function LastDateTimeofDirection(direction As String, user As String) As Date
        Return JsonConvert.DeserializeObject(Of Date)(Send(FlagPath(direction, user) & "/lastset"))
    End Function

    Public Function APILogin(username As String, password As String) As RASAPIData.loginData
        Return JsonConvert.DeserializeObject(Of RASAPIData.loginData)(Send("login", "POST", New With {username, password}))
    End Function

    Public Function ClientRetrieves(token As String) As List(Of RASAPIData.clientData)
        Return JsonConvert.DeserializeObject(Of List(Of RASAPIData.clientData))(Send("clients/retrieves", token:=token))
    End Function

    Public Function ClientSends(token As String) As List(Of RASAPIData.clientData)
        Return JsonConvert.DeserializeObject(Of List(Of RASAPIData.clientData))(Send("clients/sends", token:=token))
    End Function

    Private Function FlagPath(flag As String, user As String) As String
        Return "flags/" & Uri.EscapeDataString(user) & "/" & Uri.EscapeDataString(flag)
    End Function

    ' GET when there is no body; otherwise the body goes as JSON with the given method.
    Private Function Send(path As String, Optional method As String = "GET", Optional body As Object = Nothing, Optional token As String = "") As String
        Using wc As New WebClient
            wc.BaseAddress = My.Settings.APIBaseAddress
            wc.Encoding = Text.Encoding.UTF8
            If token <> "" Then wc.Headers(HttpRequestHeader.Authorization) = "Bearer " & token
            If body Is Nothing Then Return wc.DownloadString(path)
            wc.Headers(HttpRequestHeader.ContentType) = "application/json"
            Return wc.UploadString(path, method, JsonConvert.SerializeObject(body))
        End Using
    End Function

End Class
