' Stand-in for every program the tools start by name (taskmgr.exe, icacls.exe, SplashtopSOS.exe,
' nvClient.exe, STPrinter.exe, clientoobe.exe, the Splashtop and Netviewer installers, RASClient.exe):
' the build puts a script under each name in stubs/bin that runs it with the name first. It only records
' the name and arguments in launched.log in the stand-in storage, then exits.
Module Launched
    Sub Main(args As String())
        StubStorage.AppendLog("launched.log", String.Join(" ", args))
    End Sub
End Module
