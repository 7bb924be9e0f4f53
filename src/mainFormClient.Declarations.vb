' Declares the controls and per-instance fields of a Windows Forms client window. The WithEvents
' fields let event handlers attach to menu items, buttons and text boxes through Handles clauses.
' Field initializers build working folder paths from environment variables before the constructor
' body runs. The constructor only calls InitializeComponent, and Dispose releases the components
' container before the base form cleans up.
Imports Newtonsoft.Json.Linq
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Drawing.Printing

Partial Class mainFormClient
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Public WithEvents SelectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Archive As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Storage_to_Archive As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents RestoreFromBackup As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Files As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Explore_Transfer_Folder As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Explore_Temp_Folder As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents TaskMgr As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Fix_File_Permissions As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents UpdateToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Tool_Version As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Utilities As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents Login As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Public WithEvents btnFavFolders As System.Windows.Forms.Button
    Public WithEvents btnInstallSplashPrinter As System.Windows.Forms.Button
    Public WithEvents password As System.Windows.Forms.TextBox
    Public WithEvents statusBox As System.Windows.Forms.TextBox
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents lblPwd As System.Windows.Forms.Label

    ''' <summary>
    ''' The path is joined by plain string concatenation, so an unset USERPROFILE (Nothing) yields a
    ''' path that starts with the backslash. Nothing here creates the folder or checks that it
    ''' exists.
    ''' </summary>
    Dim SRFolder As String = (System.Environment.GetEnvironmentVariable("USERPROFILE")) + "\My Documents\LORVIRO Secure Documents"
    ''' <summary>
    ''' Environ returns an empty string when TEMP is unset, which leaves the relative-looking path
    ''' "\FileSyncClient".
    ''' </summary>
    Dim TempFolder As String = Environ("TEMP") + "\FileSyncClient"

    Private DiagsHeader As List(Of String) = New List(Of String)
    Dim bWroteFile As Boolean = False

    Public strClientID As String = ""
    ''' <summary>
    ''' Pipe-separated wildcard patterns. "*.xls*" and "*.doc*" also match extensions such as .xlsx
    ''' and .docx.
    ''' </summary>
    Dim strFileExtensions As String = "*.pdf|*.xls*|*.doc*|*.csv|*.iif|*.txt"
    Private strToken As String = ""
    ''' <summary>
    ''' Set to the moment the form is created, alongside the empty strToken above.
    ''' </summary>
    Private dtTokenExpiration As DateTime = Date.Now

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        ' Owned components are released only on explicit disposal (Disposing True). The base
        ' Dispose runs in both cases.
        If Disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

End Class
