Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class mainFormClient
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' ToolTip1 is not declared WithEvents, so a Handles clause cannot bind to it. It is also
    ''' Public, unlike the other controls here.
    ''' </summary>
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Hosted ActiveX control, wrapped by a generated AxHost class from AxSyncClientLib. Because it
    ''' is WithEvents, its events can be bound with Handles clauses in any part of this partial
    ''' class, which the plain ToolTip1 field does not allow.
    ''' </summary>
    Friend WithEvents AxRAClient1 As AxSyncClientLib.AxRAClient
    Friend WithEvents LORVIROLogo As PictureBox
    ''' <summary>
    ''' These five ColumnHeader objects take effect once added to a ListView's Columns collection. A
    ''' column's position in that collection, not the order of these declarations, decides where it
    ''' shows.
    ''' </summary>
    Friend WithEvents chName As ColumnHeader
    Friend WithEvents chSize As ColumnHeader
    Friend WithEvents chModified As ColumnHeader
    Friend WithEvents chType As ColumnHeader
    Friend WithEvents chLocation As ColumnHeader
    Friend WithEvents btnDelete As Button
    Friend WithEvents btnClear As Button
    Friend WithEvents btnSecureSend As Button
    ''' <summary>
    ''' Controls pick ImageList images by index or key, so reordering or renaming entries changes
    ''' which image each control displays.
    ''' </summary>
    Friend WithEvents imgGlobalList As ImageList
    ''' <summary>
    ''' Declared as the custom LORVIROClientTool.LORVIROTabControl type rather than the standard
    ''' TabControl.
    ''' </summary>
    Friend WithEvents tabGlobalLORVIROControl As LORVIROClientTool.LORVIROTabControl
    Friend WithEvents tabGlobalTransfer As TabPage
    ''' <summary>
    ''' Despite the gb prefix, each group here is a Panel, and each txt control is a Label rather
    ''' than a TextBox. Every group pairs one Label with one Button.
    ''' </summary>
    Friend WithEvents gbTransferRetrieve As Panel
    Friend WithEvents txtTransferRetrieve As Label
    Friend WithEvents btnTransferRetrieve As Button
    Friend WithEvents gbTransferMyData As Panel
    Friend WithEvents txtTransferMyData As Label
    Friend WithEvents btnTransferMyData As Button
    Friend WithEvents gbTransferWorking As Panel
    Friend WithEvents txtTransferWorking As Label
    Friend WithEvents btnTransferWorking As Button
    Friend WithEvents gbTransferReview As Panel
    Friend WithEvents txtTransferReview As Label
    Friend WithEvents btnTransferReview As Button
    Friend WithEvents tabGlobalSecureSend As TabPage
    Friend WithEvents tabGlobalSupport As TabPage
    Friend WithEvents gbSupportSecureSendPort As Panel
    Friend WithEvents txtSupportSecureSendPort As Label
    Friend WithEvents btnSupportSecureSendPort As Button
    Friend WithEvents gbSupportHostingPort As Panel
    Friend WithEvents txtSupportHostingPort As Label
    Friend WithEvents btnSupportHostingPort As Button
    Friend WithEvents gbSupportTransferPort As Panel
    Friend WithEvents txtSupportTransferPort As Label
    Friend WithEvents btnSupportTransferPort As Button
    Friend WithEvents gbSupportDiagsLogs As Panel
    Friend WithEvents txtSupportDiagsLogs As Label
    Friend WithEvents btnSupportDiagsLogs As Button
    Friend WithEvents gbSupportSpeedTest As Panel
    Friend WithEvents txtSupportSpeedTest As Label
    Friend WithEvents btnSupportSpeedTest As Button
    Friend WithEvents gbSupportTicket As Panel
    Friend WithEvents txtSupportTicket As Label
    Friend WithEvents btnSupportTicket As Button
    Friend WithEvents tabGlobalDesktopSharing As TabPage
    Friend WithEvents gbDesktopNetviewer As Panel
    Friend WithEvents txtDesktopNetviewer As Label
    Friend WithEvents btnDesktopNetviewer As Button
    Friend WithEvents gbDesktopSplashtop As Panel
    Friend WithEvents txtDesktopSplashtop As Label
    Friend WithEvents btnDesktopSplashtop As Button
    Friend WithEvents GroupBoxSideTabs As Panel
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents panFavorites As Panel
    Friend WithEvents tvFavorites As TreeView
    Friend WithEvents panAll As Panel
    ''' <summary>
    ''' Menu items are WithEvents so their Click events can be bound with Handles clauses.
    ''' </summary>
    Friend WithEvents SearchToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ReconfigureToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents tabGlobalSecureRetrieve As TabPage
    Friend WithEvents tvMyDocuments As TreeView
    Friend WithEvents Panel1 As Panel
    ''' <summary>
    ''' Declared as a PictureBox, not a ProgressBar, so it has no Value, Minimum or Maximum members.
    ''' </summary>
    Friend WithEvents SSProgressBar As PictureBox
    Friend WithEvents DeleteTLGsToolStripMenuItem As ToolStripMenuItem

	''' <summary>
	''' Plain Private field, not WithEvents, so no Handles clause can bind to its events. It holds
	''' Nothing until assigned.
	''' </summary>
	Private objLogin As RASLibrary.loginData
    ''' <summary>
    ''' String field that holds Nothing until some code assigns it, so code that reads it should
    ''' allow for Nothing.
    ''' </summary>
    Private tvSelected As String
    End Class
