Imports System.Collections.Concurrent
Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs each test body on one UI thread, as the program runs: the default instances (My.Forms), the
''' message loop the transfers wait in and the sync control's events all meet there. A body that does
''' not finish in time fails its test; the transfer wait loops are released so the next test can run.
''' </summary>
Public Module Ui
    Private ReadOnly Work As New BlockingCollection(Of Action)

    Public Sub Run(body As Action, Optional seconds As Integer = 90)
        Static uiThread As Thread
        If uiThread Is Nothing Then
            uiThread = New Thread(Sub()
                                      For Each item As Action In Work.GetConsumingEnumerable()
                                          item()
                                      Next
                                  End Sub) With {.IsBackground = True}
            uiThread.SetApartmentState(ApartmentState.STA)
            uiThread.Start()
        End If
        Dim done As New ManualResetEventSlim
        Dim failure As ExceptionDispatchInfo = Nothing
        Work.Add(Sub()
                     Try
                         body()
                     Catch ex As Exception
                         failure = ExceptionDispatchInfo.Capture(ex)
                     End Try
                     done.Set()
                 End Sub)
        If Not done.Wait(seconds * 1000) Then
            rsyncProcessing = False
            done.Wait(10000)
            Throw New TimeoutException("The tool did not finish within " & seconds & " seconds")
        End If
        If failure IsNot Nothing Then failure.Throw()
    End Sub
End Module

''' <summary>
''' Each test starts from a clean machine: no config, logs or saved login beside the exe (the current
''' folder, as when the tool is started from its folder), no open window, empty storage and flags, a fresh
''' user profile and temp folder. The API stand-in runs once for all tests.
''' </summary>
Public MustInherit Class ToolTest
    Protected Shared ReadOnly AppDir As String = Global.TransferTool.My.MyProject.Application.Info.DirectoryPath
    Protected Shared ReadOnly Storage As String = Path.Combine(Path.GetTempPath(), "tt-tests-" & Process.GetCurrentProcess().Id)
    Private Shared ApiServer As Process
    Protected Home, Work As String

    Protected Sub New()
        Ui.Run(AddressOf Reset)
    End Sub

    Private Sub Reset()
        If ApiServer Is Nothing Then StartStandIns()
        Dim forms As Object = Global.TransferTool.My.MyProject.Forms
        For Each p As PropertyInfo In forms.GetType().GetProperties().Where(Function(f) GetType(Form).IsAssignableFrom(f.PropertyType))
            p.SetValue(forms, Nothing)
        Next
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        NoClick = 0 : rsyncProcessing = False : rsyncError = False : SendFromBackup = 0
        BadPasswordOrLogin = 0 : TransferDisconnected = 0 : VerifyClosed = 0
        LoginToken = "" : _strUsername = "" : _strPassword = "" : gUser = "" : gPassword = ""
        For Each d As String In Directory.GetDirectories(Storage)
            Directory.Delete(d, True)
        Next
        For Each f As String In Directory.GetFiles(Storage).Concat({"*.cfg", "*.log", "up.txt", "folders.txt"}.SelectMany(Function(p) Directory.GetFiles(AppDir, p)))
            File.Delete(f)
        Next
        Dim root As String = Path.Combine(Storage, "run", Guid.NewGuid().ToString("N").Substring(0, 8))
        Home = Directory.CreateDirectory(Path.Combine(root, "home")).FullName
        Work = Directory.CreateDirectory(Path.Combine(root, "work")).FullName
        Environment.SetEnvironmentVariable("USERPROFILE", Home)
        Environment.SetEnvironmentVariable("TEMP", Directory.CreateDirectory(Path.Combine(root, "temp")).FullName)
        Environment.CurrentDirectory = AppDir
    End Sub

    Private Shared Sub StartStandIns()
        Directory.CreateDirectory(Storage)
        Environment.SetEnvironmentVariable("TRANSFERTOOL_STORAGE", Storage)
        Dim repo As String = AppDir
        Do Until Directory.Exists(Path.Combine(repo, "stubs", "bin"))
            repo = Path.GetDirectoryName(repo)
        Loop
        Environment.SetEnvironmentVariable("PATH", Path.Combine(repo, "stubs", "bin") & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        ApiServer = Process.Start(New ProcessStartInfo(Path.Combine(AppDir, "ApiServer.exe"), port.ToString()) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() ApiServer.Kill()
        Global.TransferTool.My.MySettings.Default("APIBaseAddress") = "http://127.0.0.1:" & port & "/"
        ApiServer.StandardOutput.ReadLine()
    End Sub

    ''' <summary>Writes the tool's config file the way its setup form saves it and starts the tool.</summary>
    Protected Function Start(tool As String, ParamArray configLines As String()) As Form
        Dim cfg As String = If(tool = "primary", "bzmainremote.cfg", If(tool = "firm", "acremote.cfg", If(tool = "secondary", "bzremote.cfg", "clremote.cfg")))
        File.WriteAllLines(Path.Combine(AppDir, cfg), configLines)
        Dim main As Form = StartTool(tool)
        main.Show()
        Application.DoEvents()
        Return main
    End Function

    ''' <summary>The client tool on a fresh transfer folder holding the given files.</summary>
    Friend Function StartClient(files As String(), Optional filesToSend As String = "All", Optional tool As String = "client") As mainFormClient
        Dim folder As String = MakeFiles(Path.Combine(Work, "Accounting Data"), files)
        Return DirectCast(Start(tool, "1001", folder, filesToSend, "9000"), mainFormClient)
    End Function

    Protected Function MakeFiles(folder As String, files As String()) As String
        Directory.CreateDirectory(folder)
        For Each f As String In files
            File.WriteAllText(Path.Combine(folder, f), "data of " & f)
        Next
        Return folder
    End Function

    ''' <summary>
    ''' The other side of a transfer: client 1001's files pushed from the folder through the sync control
    ''' stand-in, as the other tool does, waiting for its Complete.
    ''' </summary>
    Protected Shared Sub Push(source As String, folder As String)
        Using sync As New AxSyncClientLib.AxRAClient With {.Username = "1001", .Password = "alpha1", .SyncDirectory = folder}
            Dim done As Boolean = False
            AddHandler sync.Progress, Sub(s, e) done = done OrElse e.state = SyncClientLib.State.stComplete
            sync.Push(source)
            Assert.True(WaitFor(Function() done))
        End Using
    End Sub

    ''' <summary>A client's push of new files (SRD, SWD) for the firm or secondary tool to retrieve.</summary>
    Protected Sub ClientPush(source As String, ParamArray files As String())
        Push(source, MakeFiles(Path.Combine(Work, "client-" & source), files))
    End Sub

    ''' <summary>A form's control or field, whatever its access.</summary>
    Protected Shared Function Field(Of T)(owner As Object, name As String) As T
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim p As PropertyInfo = owner.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return CType(p.GetValue(owner), T)
        Return CType(owner.GetType().GetField(name, flags).GetValue(owner), T)
    End Function

    ''' <summary>Clicks (or double-clicks) a control or menu item the way the user does, through its events.</summary>
    Protected Shared Sub Click(owner As Object, name As String, Optional eventName As String = "OnClick")
        Dim target As Object = Field(Of Object)(owner, name)
        target.GetType().GetMethod(eventName, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(EventArgs)}, Nothing).Invoke(target, {EventArgs.Empty})
    End Sub

    ''' <summary>The text of the message box the tool last showed, "" when none is open.</summary>
    Protected Shared Function Shown() As String
        Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) TypeOf f Is MyMessageBox)
        Return If(box Is Nothing, "", DirectCast(box, MyMessageBox).lblMessage.Text)
    End Function

    Protected Shared Function Flag(name As String, Optional user As String = "1001") As Integer
        Return New RASAPIInteract().GetFlag(name, user)
    End Function

    Protected Shared Sub SetFlag(name As String, value As Integer, Optional user As String = "1001")
        Dim api As New RASAPIInteract
        api.SetFlag(name, user, value)
    End Sub

    ''' <summary>Waits, keeping the windows alive, until the condition holds; False after the time is up.</summary>
    Protected Shared Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 15) As Boolean
        Dim untilTime As Date = Date.Now.AddSeconds(seconds)
        Do Until condition()
            If Date.Now > untilTime Then Return False
            Application.DoEvents()
            Thread.Sleep(50)
        Loop
        Return True
    End Function

    ''' <summary>Waits for a program started by name to record its run in the stand-ins' log.</summary>
    Protected Shared Function Launched(program As String) As String
        Dim log As String = Path.Combine(Storage, "launched.log")
        WaitFor(Function() File.Exists(log) AndAlso File.ReadAllText(log).Contains(program))
        Return If(File.Exists(log), File.ReadAllText(log), "")
    End Function

    Protected Shared Function Names(folder As String) As String()
        If Not Directory.Exists(folder) Then Return {}
        Return Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray()
    End Function
End Class
