<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileMover
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Friend WithEvents lblFrom As System.Windows.Forms.Label
	Friend WithEvents lstFrom As System.Windows.Forms.ListBox
	Friend WithEvents lblTo As System.Windows.Forms.Label
	Friend WithEvents lstTo As System.Windows.Forms.ListBox
	Friend WithEvents btnMoveTo As System.Windows.Forms.Button
	Friend WithEvents btnMoveBack As System.Windows.Forms.Button
	Friend WithEvents btnOpen As System.Windows.Forms.Button
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblFrom = New System.Windows.Forms.Label()
        Me.lstFrom = New System.Windows.Forms.ListBox()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.lstTo = New System.Windows.Forms.ListBox()
        Me.btnMoveTo = New System.Windows.Forms.Button()
        Me.btnMoveBack = New System.Windows.Forms.Button()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblFrom
        '
        Me.lblFrom.Location = New System.Drawing.Point(12, 9)
        Me.lblFrom.Name = "lblFrom"
        Me.lblFrom.Size = New System.Drawing.Size(250, 17)
        Me.lblFrom.TabIndex = 0
        Me.lblFrom.Text = "From"
        '
        'lstFrom
        '
        Me.lstFrom.IntegralHeight = False
        Me.lstFrom.Location = New System.Drawing.Point(12, 29)
        Me.lstFrom.Name = "lstFrom"
        Me.lstFrom.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstFrom.Size = New System.Drawing.Size(250, 250)
        Me.lstFrom.Sorted = True
        Me.lstFrom.TabIndex = 1
        '
        'btnMoveTo
        '
        Me.btnMoveTo.Location = New System.Drawing.Point(271, 110)
        Me.btnMoveTo.Name = "btnMoveTo"
        Me.btnMoveTo.Size = New System.Drawing.Size(80, 30)
        Me.btnMoveTo.TabIndex = 2
        Me.btnMoveTo.Text = "Move >>"
        Me.btnMoveTo.UseVisualStyleBackColor = True
        '
        'btnMoveBack
        '
        Me.btnMoveBack.Location = New System.Drawing.Point(271, 150)
        Me.btnMoveBack.Name = "btnMoveBack"
        Me.btnMoveBack.Size = New System.Drawing.Size(80, 30)
        Me.btnMoveBack.TabIndex = 3
        Me.btnMoveBack.Text = "<< Move"
        Me.btnMoveBack.UseVisualStyleBackColor = True
        '
        'lblTo
        '
        Me.lblTo.Location = New System.Drawing.Point(360, 9)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(250, 17)
        Me.lblTo.TabIndex = 4
        Me.lblTo.Text = "To"
        '
        'lstTo
        '
        Me.lstTo.IntegralHeight = False
        Me.lstTo.Location = New System.Drawing.Point(360, 29)
        Me.lstTo.Name = "lstTo"
        Me.lstTo.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstTo.Size = New System.Drawing.Size(250, 250)
        Me.lstTo.Sorted = True
        Me.lstTo.TabIndex = 5
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(12, 290)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(105, 30)
        Me.btnOpen.TabIndex = 6
        Me.btnOpen.Text = "Open"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'FileMover
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(622, 330)
        Me.Controls.Add(Me.lblFrom)
        Me.Controls.Add(Me.lstFrom)
        Me.Controls.Add(Me.btnMoveTo)
        Me.Controls.Add(Me.btnMoveBack)
        Me.Controls.Add(Me.lblTo)
        Me.Controls.Add(Me.lstTo)
        Me.Controls.Add(Me.btnOpen)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FileMover"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Move Files"
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
