''' <summary>
''' Starts a tool the way its users do, for the start tests, since a setup form's Save restarts the
''' program: TransferTool.Tests.exe TOOL [ID] FOLDER. A setup form gets the ID and folder and is
''' saved (the program restarts with the same arguments); a main form is shown and its name and
''' status text are written to the file DRIVER_RESULT names.
''' </summary>
Public Module Driver
    Sub Main(args As String())
        Dim started As Form = TransferTool.mGlobals.StartTool(args(0))
        If started.Name.StartsWith("frmSetup") Then
            Dim fields As String() = If(args(0) = "firm", {"RASFolderField"}, {"user", "directory"})
            For i As Integer = 0 To fields.Length - 1
                DirectCast(started.Controls.Find(fields(i), True)(0), TextBox).Text = args(i + 1)
            Next
            DirectCast(started.Controls.Find("btnSave", True)(0), Button).PerformClick()
        Else
            started.Show()
            Application.DoEvents()
            File.WriteAllText(Environment.GetEnvironmentVariable("DRIVER_RESULT"), started.Name & "|" & started.Controls.Find("statusBox", True)(0).Text)
        End If
    End Sub
End Module
