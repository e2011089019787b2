' Stand-in for XDMessaging (outside code that can't be had here): only the members Tutis calls.
' The Compatibility mode is a shared folder under the temp folder, one sub-folder per channel and one
' file per message. A listener polls the folders of its channels and raises MessageReceived (on its
' own background thread) once for each message sent after it registered the channel, so every
' listener of a channel, in any process, receives each message once. Old message files are removed.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports XDMessaging.Entities

Namespace XDMessaging

    Public Enum XDTransportMode
        Compatibility
    End Enum

    Public Interface IXDBroadcaster
        Sub SendToChannel(ByVal channelName As String, ByVal message As String)
    End Interface

    Public Interface IXDListener
        Inherits IDisposable
        Sub RegisterChannel(ByVal channelName As String)
        Sub UnRegisterChannel(ByVal channelName As String)
        Event MessageReceived(ByVal sender As Object, ByVal e As XDMessageEventArgs)
    End Interface

    Public Class XDMessageEventArgs
        Inherits EventArgs

        Public Sub New(ByVal dataGram As DataGram)
            Me.DataGram = dataGram
        End Sub

        Public ReadOnly Property DataGram As DataGram
    End Class

    Public Class XDMessagingClient
        Public ReadOnly Property Listeners As New XDListeners
        Public ReadOnly Property Broadcasters As New XDBroadcasters
    End Class

    Public Class XDListeners
        ''' <summary>
        ''' The mode argument is ignored and a new folder listener is returned on every call,
        ''' whereas the library picks a different transport for each mode.
        ''' </summary>
        Public Function GetListenerForMode(ByVal mode As XDTransportMode) As IXDListener
            Return New XDFolderListener
        End Function
    End Class

    Public Class XDBroadcasters
        ''' <summary>
        ''' The mode argument is ignored and a folder broadcaster is always returned, whereas the
        ''' library picks a different transport for each mode.
        ''' </summary>
        Public Function GetBroadcasterForMode(ByVal mode As XDTransportMode) As IXDBroadcaster
            Return New XDFolderBroadcaster
        End Function
    End Class

    ''' <summary>Where the Compatibility mode keeps its channels and how message files are named.</summary>
    Friend Module XDFolder

        Friend ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "XDMessaging")
        Friend Const KeepTicks As Long = 60L * TimeSpan.TicksPerSecond
        Private m_lastTicks As Long

        Friend Function ChannelFolder(ByVal channelName As String) As String
            Dim name As String = channelName
            For Each c As Char In Path.GetInvalidFileNameChars()
                name = name.Replace(c, "_"c)
            Next
            Return Path.Combine(Root, name)
        End Function

        ''' <summary>UTC ticks, strictly rising within this process so that file names keep the send order.</summary>
        Friend Function NextTicks() As Long
            SyncLock GetType(XDFolder)
                Dim ticks As Long = DateTime.UtcNow.Ticks
                If ticks <= m_lastTicks Then ticks = m_lastTicks + 1
                m_lastTicks = ticks
                Return ticks
            End SyncLock
        End Function

        Friend Function TicksOf(ByVal fileName As String) As Long
            Dim ticks As Long
            Long.TryParse(fileName.Split("-"c)(0), ticks)
            Return ticks
        End Function

    End Module

    Friend Class XDFolderBroadcaster
        Implements IXDBroadcaster

        Public Sub SendToChannel(ByVal channelName As String, ByVal message As String) Implements IXDBroadcaster.SendToChannel
            Dim folder As String = ChannelFolder(channelName)
            Directory.CreateDirectory(folder)
            Dim name As String = NextTicks().ToString("D19") & "-" & Guid.NewGuid().ToString("N") & ".msg"
            ' Written beside the channel folder, then moved in, so a listener never reads half a message.
            Dim temp As String = Path.Combine(Root, name & ".tmp")
            File.WriteAllText(temp, message, Encoding.UTF8)
            File.Move(temp, Path.Combine(folder, name))
        End Sub

    End Class

    Friend Class XDFolderListener
        Implements IXDListener

        Public Event MessageReceived(ByVal sender As Object, ByVal e As XDMessageEventArgs) Implements IXDListener.MessageReceived

        Private ReadOnly m_channels As New Dictionary(Of String, Long)
        Private ReadOnly m_seen As New HashSet(Of String)
        Private m_thread As Thread
        Private m_disposed As Boolean

        Public Sub RegisterChannel(ByVal channelName As String) Implements IXDListener.RegisterChannel
            SyncLock m_channels
                If m_disposed Then Throw New ObjectDisposedException("IXDListener")
                Directory.CreateDirectory(ChannelFolder(channelName))
                If Not m_channels.ContainsKey(channelName) Then m_channels.Add(channelName, NextTicks())
                If m_thread Is Nothing Then
                    m_thread = New Thread(AddressOf Poll)
                    m_thread.IsBackground = True
                    m_thread.Name = "XDMessaging listener"
                    m_thread.Start()
                End If
            End SyncLock
        End Sub

        Public Sub UnRegisterChannel(ByVal channelName As String) Implements IXDListener.UnRegisterChannel
            SyncLock m_channels
                m_channels.Remove(channelName)
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock m_channels
                m_disposed = True
                m_channels.Clear()
            End SyncLock
        End Sub

        Private Sub Poll()
            Do
                Dim channels As KeyValuePair(Of String, Long)()
                SyncLock m_channels
                    If m_disposed Then Exit Do
                    channels = m_channels.ToArray()
                End SyncLock
                For Each channel As KeyValuePair(Of String, Long) In channels
                    ReadChannel(channel.Key, channel.Value)
                Next
                Thread.Sleep(100)
            Loop
        End Sub

        Private Sub ReadChannel(ByVal channelName As String, ByVal registeredTicks As Long)
            Dim folder As String = ChannelFolder(channelName)
            Dim files As String()
            Try
                files = Directory.GetFiles(folder, "*.msg").Select(Function(f) Path.GetFileName(f)).ToArray()
            Catch ex As IOException
                Exit Sub
            End Try
            Array.Sort(files, StringComparer.Ordinal)

            Dim oldest As Long = DateTime.UtcNow.Ticks - KeepTicks
            m_seen.RemoveWhere(Function(seen) TicksOf(seen.Substring(seen.LastIndexOf("/"c) + 1)) < oldest)
            For Each name As String In files
                Dim ticks As Long = TicksOf(name)
                If ticks < oldest Then
                    Try
                        File.Delete(Path.Combine(folder, name))
                    Catch ex As Exception
                    End Try
                ElseIf ticks >= registeredTicks AndAlso m_seen.Add(channelName & "/" & name) Then
                    Dim message As String
                    Try
                        message = File.ReadAllText(Path.Combine(folder, name), Encoding.UTF8)
                    Catch ex As IOException
                        Continue For ' removed by another listener as too old
                    End Try
                    SyncLock m_channels
                        If m_disposed OrElse Not m_channels.ContainsKey(channelName) Then Exit Sub
                    End SyncLock
                    Try
                        RaiseEvent MessageReceived(Me, New XDMessageEventArgs(New DataGram(channelName, message)))
                    Catch ex As Exception
                    End Try
                End If
            Next
        End Sub

    End Class

End Namespace

Namespace XDMessaging.Entities

    Public Class DataGram

        Public Sub New(ByVal channel As String, ByVal message As String)
            Me.Channel = channel
            Me.Message = message
        End Sub

        Public ReadOnly Property Channel As String
        Public ReadOnly Property Message As String
    End Class

End Namespace
