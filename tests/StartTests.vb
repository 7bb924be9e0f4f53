''' <summary>
''' Starts each tool on a config written by Start and checks the form it opens: the client's status
''' shows its ID, the primary's title, the secondary's form type and its ReviewDir of
''' folder\review\1001. Without a config, the firm and client tools open their setup forms.
''' clremote.cfg is deleted first because the client run wrote one.
''' </summary>
Public Class StartTests
    Inherits ToolTest

    ' Each tool opens its main form from its config file, and its setup form without one.
    <Fact>
    Public Sub EachToolOpensItsMainFormWithAConfigAndItsSetupFormWithout()
        Ui.Run(Sub()
                   Dim folder As String = MakeFiles(Path.Combine(Work, "data"), {})
                   Dim client As Form = Start("client", "1001", folder, "All", "9000")
                   Assert.Contains("My Client ID is 1001", Field(Of TextBox)(client, "statusBox").Text)
                   client.Dispose()
                   Assert.Equal("RAS Primary Tool", Start("primary", "1001", folder, "All", "9000").Text)
                   Assert.IsType(Of mainFormRemote)(Start("secondary", "1001", folder, "All", "9000"))
                   Assert.Equal(folder & "\review\1001", ReviewDir)
                   Assert.IsType(Of frmSetupFirm)(StartTool("firm"))
                   File.Delete(Path.Combine(AppDir, "clremote.cfg"))
                   Assert.IsType(Of frmSetupClient)(StartTool("client"))
               End Sub)
    End Sub
End Class
