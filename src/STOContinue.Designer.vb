<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class STOContinue
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'The controls and their layout come from SWDContinue; only the texts differ.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.Text = "Send to Office moves the working files out of the work folder and sends them to the office." & vbCrLf & vbCrLf & "Do you want to continue?"
        '
        'STOContinue
        '
        Me.Name = "STOContinue"
        Me.Text = "Send to Office"
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
