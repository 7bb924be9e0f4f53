''' <summary>
''' Tests each tool's setup form: an empty ID is refused, Cancel disposes the form, and Save writes
''' the tool's config beside the exe and restarts into its main form. Save restarts the program, so
''' those steps run in a separate process started by RunDriver. That process gets the setup values
''' as arguments and writes the form it ends on to a result file. The tests then read the config it
''' left in AppDir. The last test starts each main form with saved port 9005 and checks the port
''' Reconfigure selects.
''' </summary>
Public Class SetupTests
    Inherits ToolTest

    ''' <summary>
    ''' Starts TransferTool.Tests.exe under mono with DRIVER_RESULT naming a result file in Work,
    ''' and waits up to 60 seconds for a result. It then kills every process whose environment has
    ''' that same DRIVER_RESULT entry, read from the NUL-separated /proc/&lt;id&gt;/environ.
    ''' Processes whose environment cannot be read are skipped.
    ''' </summary>
    Private Function RunDriver(ParamArray args As String()) As String
        Dim result As String = Path.Combine(Work, "driver-result.txt")
        ' Each argument is wrapped in double quotes so paths with spaces stay one argument.
        Dim info As New ProcessStartInfo("mono", String.Join(" ", {Path.Combine(AppDir, "TransferTool.Tests.exe")}.Concat(args).Select(Function(a) """" & a & """"))) With {.UseShellExecute = False, .WorkingDirectory = Work}
        info.EnvironmentVariables("DRIVER_RESULT") = result
        Process.Start(info).Dispose()
        ' Waits for the "|" that separates the form name from its status text, not just for the
        ' file, so a file that is still empty does not count.
        Dim arrived As Boolean = WaitFor(Function() File.Exists(result) AndAlso File.ReadAllText(result).Contains("|"), 60)
        For Each p As Process In Process.GetProcesses()
            Try
                If File.ReadAllText("/proc/" & p.Id & "/environ").Split(ChrW(0)).Contains("DRIVER_RESULT=" & result) Then p.Kill()
            Catch ex As Exception
            End Try
        Next
        ' Asserted only after the kill loop, so leftover processes are ended even when no result
        ' came.
        Assert.True(arrived, "The restarted tool wrote no result")
        Return File.ReadAllText(result)
    End Function

    Private Function Config(name As String) As String()
        Return File.ReadAllLines(Path.Combine(AppDir, name))
    End Function

    ' Make Subfolder, Use Users Folder, empty ID refused, Cancel; Save writes clremote.cfg and restarts into mainFormClient.
    <Fact>
    Public Sub ClientSetupRefusesAnEmptyIdAndSaveRestartsIntoTheMainForm()
        Ui.Run(Sub()
                   Dim setup As frmSetupClient = DirectCast(StartTool("client"), frmSetupClient)
                   setup.directory.Text = Work
                   Click(setup, "btnMakeSubfolder")
                   ' Make Subfolder appends "\Accounting Data" to the typed folder and then
                   ' disables itself.
                   Assert.Equal(Work & "\Accounting Data", setup.directory.Text)
                   Assert.False(setup.btnMakeSubfolder.Enabled)
                   Click(setup, "btnUseUsersFolder")
                   Assert.Equal("C:\Users\Public\Documents\Intuit\QuickBooks\Company Files", setup.directory.Text)
                   Click(setup, "btnSave")
                   Assert.Equal("You must put in the User ID", Shown())
                   Assert.False(File.Exists(Path.Combine(AppDir, "clremote.cfg")))
                   Click(setup, "btnCancel")
                   Assert.True(setup.IsDisposed)
                   Dim folder As String = Path.Combine(Work, "books")
                   ' The ID is entered as "01001", yet both the status text and the config hold
                   ' 1001, so the leading zero is dropped.
                   Dim result As String = RunDriver("client", "01001", folder)
                   Assert.StartsWith("mainFormClient|My Client ID is 1001", result)
                   ' The saved folder uses backslashes, so the expected path has its "/"
                   ' separators replaced.
                   Assert.Equal({"1001", folder.Replace("/", "\"), "All", "9000"}, Config("clremote.cfg"))
                   Assert.True(Directory.Exists(folder))
               End Sub)
    End Sub

    ' Cancel closes; Save writes acremote.cfg, makes backup, review and work and restarts into mainFormFirm.
    <Fact>
    Public Sub FirmSetupSaveMakesTheFoldersAndRestartsIntoTheMainForm()
        Ui.Run(Sub()
                   Dim setup As Form = StartTool("firm")
                   Click(setup, "btnCancel")
                   Assert.True(setup.IsDisposed)
                   Dim folder As String = Path.Combine(Work, "ras")
                   Dim result As String = RunDriver("firm", folder)
                   Assert.StartsWith("mainFormFirm|The RAS Folder is " & folder.Replace("/", "\") & vbCrLf, result)
                   Assert.Equal({"RAS Folder=" & folder.Replace("/", "\"), "9000"}, Config("acremote.cfg"))
                   ' Save creates exactly these three subfolders, compared in sorted order.
                   Assert.Equal({"backup", "review", "work"}, Directory.GetDirectories(folder).Select(Function(d) Path.GetFileName(d)).OrderBy(Function(d) d))
               End Sub)
    End Sub

    ' Empty ID refused, Cancel closes; Save writes bzremote.cfg and restarts into mainFormRemote.
    <Fact>
    Public Sub SecondarySetupRefusesAnEmptyIdAndSaveRestartsIntoTheMainForm()
        Ui.Run(Sub()
                   Dim setup As frmSetupRemote = DirectCast(StartTool("secondary"), frmSetupRemote)
                   Click(setup, "btnSave")
                   Assert.Equal("You must put in the User ID", Shown())
                   Assert.False(File.Exists(Path.Combine(AppDir, "bzremote.cfg")))
                   Click(setup, "btnCancel")
                   Assert.True(setup.IsDisposed)
                   Dim folder As String = Path.Combine(Work, "ras")
                   Assert.StartsWith("mainFormRemote|", RunDriver("secondary", "1001", folder))
                   ' The saved filter here is "QBWs only", where the client's config gets "All".
                   Assert.Equal({"1001", folder.Replace("/", "\"), "QBWs only", "9000"}, Config("bzremote.cfg"))
                   Assert.True(Directory.Exists(folder))
               End Sub)
    End Sub

    ' Reconfigure on a config whose port is not listed selects the first port, so Save has one to write.
    <Fact>
    Public Sub ReconfigureSelectsTheFirstPortWhenTheSavedOneIsNotListed()
        Ui.Run(Sub()
                   Dim folder As String = MakeFiles(Path.Combine(Work, "ras"), {})
                   ' Port 9005 is not in the list, so Reconfigure selects the first entry, 9000;
                   ' the check reads the default form instance that Reconfigure opened.
                   Click(Start("client", "1001", folder, "All", "9005"), "btnReconfigure")
                   Assert.Equal("9000", Global.TransferTool.My.MyProject.Forms.frmSetupClient.ListPort.SelectedItem)
                   Click(Start("firm", "RAS Folder=" & folder, "9005"), "Reconfigure")
                   Assert.Equal("9000", Global.TransferTool.My.MyProject.Forms.frmSetupFirm.ListPort.SelectedItem)
                   Click(Start("secondary", "1001", folder, "All", "9005"), "Reconfigure")
                   Assert.Equal("9000", Global.TransferTool.My.MyProject.Forms.frmSetupRemote.ListPort.SelectedItem)
               End Sub)
    End Sub
End Class
