' Stand-in helper shared by the stand-ins in stubs/ (sync control, RASLibrary, API server, launched programs):
' the one folder that stands for the servers' storage and the accounts file shipped beside this library.
' Not part of TransferTool; the real services keep their own storage.
Public Class StubAccount
    Public Kind As String
    Public Id As String
    Public Password As String
    Public Company As String
End Class

Public Module StubStorage
    ' The storage folder: TRANSFERTOOL_STORAGE, or a folder under the temp folder when it is unset.
    Public Function Root() As String
        Dim folder As String = Environment.GetEnvironmentVariable("TRANSFERTOOL_STORAGE")
        If String.IsNullOrEmpty(folder) Then folder = Path.Combine(Path.GetTempPath(), "transfertool-storage")
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Function Folder(ParamArray parts As String()) As String
        Dim result As String = Path.Combine({Root()}.Concat(parts).ToArray())
        Directory.CreateDirectory(result)
        Return result
    End Function

    ' accounts.txt: one account a line, "kind|id|password|company", kind client or firm; # starts a comment.
    Public Function Accounts() As List(Of StubAccount)
        Dim file As String = Path.Combine(Path.GetDirectoryName(GetType(StubAccount).Assembly.Location), "accounts.txt")
        Dim list As New List(Of StubAccount)
        For Each line As String In IO.File.ReadAllLines(file)
            Dim parts As String() = line.Split("|"c)
            If line.StartsWith("#") OrElse parts.Length < 4 Then Continue For
            list.Add(New StubAccount With {.Kind = parts(0), .Id = parts(1), .Password = parts(2), .Company = parts(3)})
        Next
        Return list
    End Function

    Public Function FindAccount(kind As String, id As String) As StubAccount
        Return Accounts().FirstOrDefault(Function(a) a.Kind = kind AndAlso a.Id = id)
    End Function

    ' Appends one line to a log in the storage folder (notifications, launched programs).
    Public Sub AppendLog(name As String, line As String)
        IO.File.AppendAllText(Path.Combine(Root(), name), Date.Now.ToString("s") & " " & line & Environment.NewLine)
    End Sub
End Module
