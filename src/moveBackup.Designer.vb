<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class moveBackup
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	Friend WithEvents btnArchiveAll As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnArchiveAll = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        Me.lblFrom.Text = "Backup"
        Me.lblTo.Text = "Transfer folder"
        Me.btnMoveTo.Text = "Restore >>"
        Me.btnMoveBack.Visible = False
        '
        'btnArchiveAll
        '
        Me.btnArchiveAll.Location = New System.Drawing.Point(130, 290)
        Me.btnArchiveAll.Name = "btnArchiveAll"
        Me.btnArchiveAll.Size = New System.Drawing.Size(105, 30)
        Me.btnArchiveAll.TabIndex = 7
        Me.btnArchiveAll.Text = "Archive All"
        Me.btnArchiveAll.UseVisualStyleBackColor = True
        '
        'moveBackup
        '
        Me.Controls.Add(Me.btnArchiveAll)
        Me.Name = "moveBackup"
        Me.Text = "Backup"
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
