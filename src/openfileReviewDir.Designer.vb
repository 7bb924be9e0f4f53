<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class openfileReviewDir
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'openfileReviewDir
        '
        Me.Name = "openfileReviewDir"
        Me.Text = "Review Data"
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
