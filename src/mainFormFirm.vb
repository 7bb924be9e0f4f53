' Declares the controls and form-level state of a Windows Forms window. The window is built around
' an ActiveX remote-access client, a favorites tree, and tabbed transfer, secure-send and support
' panels of buttons and labels. Each control field is WithEvents, so handlers elsewhere in the
' class can attach through Handles clauses. The plain Dim fields are shared across the class's
' methods and hold login flags, client lists, a temporary folder path, an access token with its
' expiry, and the current tree selection.
Imports RASLibrary
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Security.Cryptography

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Friend Class mainFormFirm
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' Reassigning a WithEvents field detaches the handlers bound through Handles from the old
    ''' control and attaches them to the new one, so these fields should be set deliberately rather
    ''' than replaced casually.
    ''' </summary>
    Friend WithEvents Reconfigure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Explore_Temp_Folder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Remove_Encrypted_Passwords As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Tool_Version As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Utilities As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Friend WithEvents btnSplashtop As System.Windows.Forms.Button
    ''' <summary>
    ''' The Ax prefix marks a Windows Forms wrapper around an ActiveX control, so the control's COM
    ''' class must be registered for the form to be created.
    ''' </summary>
    Friend WithEvents AxRAClient1 As AxSyncClientLib.AxRAClient
    Friend WithEvents btnNV As Button
    Friend WithEvents btnNVClient As Button
    Friend WithEvents btnRefresh As Button
    Friend WithEvents btnDownload As Button
    Friend WithEvents imgGlobalList As ImageList
    Friend WithEvents GroupBoxSideTabs As Panel
    Friend WithEvents tabGlobalTransfer As TabPage
    Friend WithEvents gbTransferRetrieve As Panel
    Friend WithEvents txtTransferRetrieve As Label
    Friend WithEvents btnTransferSendToOffice As Button
    Friend WithEvents gbTransferMyData As Panel
    Friend WithEvents txtTransferWorking As Label
    Friend WithEvents btnTransferSendToClient As Button
    Friend WithEvents gbTransferWorking As Panel
    Friend WithEvents txtExploreFolders As Label
    Friend WithEvents btnTransferExploreFolders As Button
    Friend WithEvents gbTransferReview As Panel
    Friend WithEvents txtTransferReview As Label
    Friend WithEvents btnTransferRetrieveData As Button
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
    Friend WithEvents txtSupportSpeedTest As Label
    Friend WithEvents btnSupportSpeedTest As Button
    Friend WithEvents gbSupportTicket As Panel
    Friend WithEvents gbDesktopNetviewer As Panel
    Friend WithEvents txtDesktopNetviewer As Label
    Friend WithEvents gbDesktopSplashtop As Panel
    Friend WithEvents txtDesktopSplashtop As Label
    Friend WithEvents gbRASMgmt As Panel
    Friend WithEvents btnRefreshcbRetrieves As Button
    Friend WithEvents btnRefreshcbSends As Button
    Friend WithEvents btnLogin As Button
    Friend WithEvents txtLogin As Label
    Friend WithEvents RASLogo As PictureBox
    Friend WithEvents lblFileProgress As Label
    Friend WithEvents gbSupportSpeedTest As Panel
    Friend WithEvents txtSecureRetrieveClient As Label
    Friend WithEvents txtSecureRetrieve As Label
    Friend WithEvents btnSplashClient As Button
    Friend WithEvents tabGlobalSSToClient As TabPage
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents panFavorites As Panel
    Friend WithEvents tvFavorites As TreeView
    Friend WithEvents panAll As Panel
    Friend WithEvents ShowClientIDPasswordEntry As ToolStripMenuItem

    ''' <summary>
    ''' Both login flags start False, as VB initializes Boolean fields, and each is tracked on its
    ''' own.
    ''' </summary>
    Dim RASAPI_LoggedIn As Boolean
    Dim SS_LoggedIn As Boolean
    ''' <summary>
    ''' The two client lists start empty, because Load selects item 0 of cbRetrieves and cbSends
    ''' before any login and their change handlers walk them; FullClientList is Nothing until assigned.
    ''' </summary>
    Dim RetrieveList As New List(Of RASAPIData.clientData)
    Dim SendList As New List(Of RASAPIData.clientData)
    Dim FullClientList As List(Of Client)
    Dim SRusername As String

    ''' <summary>
    ''' This path is evaluated once when the form is constructed, so a later change to TEMP is not
    ''' seen; with TEMP at C:\Temp the result is C:\Temp\FileSyncClient.
    ''' </summary>
    Dim TempFolder As String = Environ("TEMP") + "\FileSyncClient"
    Dim DiagsHeader As New List(Of String)
    Dim bWroteFile As Boolean
    Dim strToken As String
    ''' <summary>
    ''' Defaults to DateTime.MinValue, so until it is assigned it is earlier than any current time.
    ''' </summary>
    Dim dtTokenExpiration As DateTime
    Dim strDownloadFolder As String
    ''' <summary>
    ''' objLogin, tvSelected and strToken stay Nothing until assigned, so any read before then must
    ''' allow for Nothing.
    ''' </summary>
    Dim objLogin As loginData

    Dim tvSelected As String

End Class
