' Stand-in for the rsync-style sync control (ActiveX AxSyncClientLib.AxRAClient and its type library
' SyncClientLib). Not the real control: it copies files for real between the local folders and the
' stand-in storage (StubStorage), one folder per Username, and raises Progress the way the forms expect:
' after the call has returned, through the message loop, always ending with Complete.
Namespace SyncClientLib
    Public Enum StrongAlgorithm
        SHA1
        Blowfish
        strongAlgorithm_MD4_MD5
    End Enum

    Public Enum State
        stStart = 0
        stGenerating = 1
        stSendingCopy = 2
        stSendingUpdates = 3
        stUpdatesSent = 4
        stReceiving = 5
        stWarning = 6
        stError = 8
        stComplete = 9
        stateSyncStart = 0
        stateGenerating = 1
        stateSendingCopy = 2
        stateSendingUpdates = 3
        stateUpdatesSent = 4
        stateReceiving = 5
        stateWarning = 6
        stateSyncError = 8
        stateSyncComplete = 9
    End Enum
End Namespace

Namespace AxSyncClientLib
    Public Class _IRAClientEvents_ProgressEvent
        Public state As SyncClientLib.State
        Public filename As String = ""
        Public progressMessage As String = ""
        Public bytesTransferred As Integer
        Public totalBytes As Integer
    End Class

    Public Delegate Sub _IRAClientEvents_ProgressEventHandler(sender As Object, e As _IRAClientEvents_ProgressEvent)

    ''' <summary>
    ''' Derives from Control rather than System.Windows.Forms.AxHost, which ActiveX wrapper classes
    ''' extend. As a result, no ActiveX control is ever created, OcxState is only a stored value
    ''' that nothing applies, and BeginInit and EndInit do nothing.
    ''' </summary>
    Public Class AxRAClient
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize

        Public Event Progress As _IRAClientEvents_ProgressEventHandler

        Public Property OcxState As System.Windows.Forms.AxHost.State
        Public Property ServerName As String
        Public Property ServerPort As Integer
        Public Property CertificateName As String
        Public Property Username As String = ""
        Public Property Password As String = ""
        Public Property BlockSize As Integer
        Public Property Algorithm As SyncClientLib.StrongAlgorithm
        Public Property ReceiveTimeout As Integer
        Public Property SyncDirectory As String
        Public Property PullDirectory As String
        Public Property ArchiveName As String
        Public Property FileFilters As String = "*"
        Public Property Recurse As Boolean

        ' Which storage channel each source writes to or reads from.
        Private Shared ReadOnly Channels As New Dictionary(Of String, String) From {
            {"SRD", "review"}, {"FRRD", "review"},
            {"SWD", "work"}, {"FSTO", "work"}, {"FRWD", "work"},
            {"FSTC", "toclient"}, {"RWD", "toclient"}}

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        ' Sends the top-level files of SyncDirectory that match FileFilters; the channel then holds just them.
        Public Sub Push(source As String)
            Dim events As New List(Of _IRAClientEvents_ProgressEvent)
            If LoggedIn(events) Then
                Dim channel As String = ChannelFolder(source)
                For Each old As String In Directory.GetFiles(channel)
                    File.Delete(old)
                Next
                CopyAll(MatchingFiles(SyncDirectory), channel, SyncClientLib.State.stSendingCopy, events)
            End If
            Deliver(events)
        End Sub

        ' Brings the files of the source's channel into PullDirectory.
        Public Sub Pull(source As String)
            Dim events As New List(Of _IRAClientEvents_ProgressEvent)
            If LoggedIn(events) Then
                Directory.CreateDirectory(PullDirectory)
                CopyAll(Directory.GetFiles(ChannelFolder(source)), PullDirectory, SyncClientLib.State.stReceiving, events)
            End If
            Deliver(events)
        End Sub

        ' Stores one file (a log or a report) for the support team under the Username.
        Public Sub SendFile(localPath As String)
            Dim events As New List(Of _IRAClientEvents_ProgressEvent)
            events.Add(NewEvent(SyncClientLib.State.stStart, localPath, "", 0, 0))
            Try
                File.Copy(localPath, Path.Combine(StubStorage.Folder("logs", If(Username = "", "_", Username)), Path.GetFileName(localPath)), True)
                events.Add(NewEvent(SyncClientLib.State.stUpdatesSent, localPath, "", 0, 1))
            Catch ex As Exception
                events.Add(NewEvent(SyncClientLib.State.stError, localPath, ex.Message, 0, 0))
            End Try
            Deliver(events)
        End Sub

        Private Function LoggedIn(events As List(Of _IRAClientEvents_ProgressEvent)) As Boolean
            events.Add(NewEvent(SyncClientLib.State.stStart, "", "", 0, 0))
            Dim account As StubAccount = StubStorage.FindAccount("client", Username)
            If account Is Nothing OrElse account.Password <> Password Then
                events.Add(NewEvent(SyncClientLib.State.stError, "", "The Username and/or Password is invalid.", 0, 0))
                Return False
            End If
            Return True
        End Function

        Private Function ChannelFolder(source As String) As String
            Return StubStorage.Folder("sync", Username, Channels(source))
        End Function

        Private Function MatchingFiles(folder As String) As String()
            Return FileFilters.Split("|"c, ";"c).SelectMany(Function(filter) Directory.GetFiles(folder, filter.Trim())).Distinct().ToArray()
        End Function

        Private Sub CopyAll(files As String(), target As String, copyState As SyncClientLib.State, events As List(Of _IRAClientEvents_ProgressEvent))
            events.Add(NewEvent(SyncClientLib.State.stGenerating, "", "", 0, files.Length))
            For Each source As String In files
                Try
                    Dim size As Integer = CInt(Math.Max(1, New FileInfo(source).Length))
                    File.Copy(source, Path.Combine(target, Path.GetFileName(source)), True)
                    File.SetAttributes(Path.Combine(target, Path.GetFileName(source)), FileAttributes.Normal)
                    events.Add(NewEvent(copyState, source, "", size, size))
                    events.Add(NewEvent(SyncClientLib.State.stUpdatesSent, source, "", size, size))
                Catch ex As IOException
                    events.Add(NewEvent(SyncClientLib.State.stError, source, "Error opening file for reading: " & ex.Message, 0, 0))
                End Try
            Next
        End Sub

        Private Shared Function NewEvent(state As SyncClientLib.State, name As String, message As String, bytes As Integer, total As Integer) As _IRAClientEvents_ProgressEvent
            Return New _IRAClientEvents_ProgressEvent With {.state = state, .filename = name, .progressMessage = message, .bytesTransferred = bytes, .totalBytes = total}
        End Function

        ' The events reach the form only once the caller is back in its message loop (DoEvents).
        Private Sub Deliver(events As List(Of _IRAClientEvents_ProgressEvent))
            events.Add(NewEvent(SyncClientLib.State.stComplete, "", "", 0, 0))
            If Not IsHandleCreated Then CreateHandle()
            BeginInvoke(New Action(Sub()
                                       For Each e As _IRAClientEvents_ProgressEvent In events
                                           RaiseEvent Progress(Me, e)
                                       Next
                                   End Sub))
        End Sub
    End Class
End Namespace
