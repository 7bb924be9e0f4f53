' Stand-in for every program the tools start by name (taskmgr.exe, icacls.exe, SplashtopSOS.exe,
' nvClient.exe, STPrinter.exe, clientoobe.exe, the Splashtop and Netviewer installers, RASClient.exe):
' the build copies it to stubs/bin under each name. It only records its name and arguments in
' launched.log in the stand-in storage, then exits.
Module Launched
    Sub Main(args As String())
        StubStorage.AppendLog("launched.log", Path.GetFileName(GetType(Launched).Assembly.Location) & " " & String.Join(" ", args))
    End Sub
End Module
