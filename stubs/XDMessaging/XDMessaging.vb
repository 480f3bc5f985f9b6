' Stand-in for the XDMessaging library: messages cross between processes on this machine through
' files, one folder a channel under the temp folder. Every listener registered on a channel gets
' each message sent to that channel after it registered, from any process.
Imports System.IO
Imports System.Threading

Namespace XDMessaging
    Public Enum XDTransportMode
        Compatibility = 1
    End Enum

    Public Class DataGram
        Public Property Message As String
    End Class

    Public Class XDMessageEventArgs
        Inherits EventArgs
        Public Property DataGram As DataGram
    End Class

    Public Interface IXDBroadcaster
        Sub SendToChannel(ByVal channelName As String, ByVal message As String)
    End Interface

    Public Interface IXDListener
        Inherits IDisposable
        Event MessageReceived As EventHandler(Of XDMessageEventArgs)
        Sub RegisterChannel(ByVal channelName As String)
        Sub UnRegisterChannel(ByVal channelName As String)
    End Interface

    Public Class XDMessagingClient
        Public ReadOnly Property Listeners As New ListenerFactory()
        Public ReadOnly Property Broadcasters As New BroadcasterFactory()

        Public Class ListenerFactory
            Public Function GetListenerForMode(ByVal mode As XDTransportMode) As IXDListener
                Return New FileListener()
            End Function
        End Class

        Public Class BroadcasterFactory
            Public Function GetBroadcasterForMode(ByVal mode As XDTransportMode) As IXDBroadcaster
                Return New FileBroadcaster()
            End Function
        End Class

        Friend Shared Function ChannelFolder(ByVal channelName As String) As String
            Dim folder As String = Path.Combine(Path.GetTempPath(), "XDMessaging", channelName)
            Directory.CreateDirectory(folder)
            Return folder
        End Function
    End Class

    Friend Class FileBroadcaster
        Implements IXDBroadcaster

        ''' <summary>Writes the message under a name that sorts by time, then drops messages older than a minute.</summary>
        Public Sub SendToChannel(ByVal channelName As String, ByVal message As String) Implements IXDBroadcaster.SendToChannel
            Dim folder As String = XDMessagingClient.ChannelFolder(channelName)
            Dim name As String = DateTime.UtcNow.Ticks.ToString("D19") & "-" & Guid.NewGuid().ToString("N")
            File.WriteAllText(Path.Combine(folder, name & ".tmp"), message)
            File.Move(Path.Combine(folder, name & ".tmp"), Path.Combine(folder, name & ".msg"))
            For Each old As String In Directory.GetFiles(folder, "*.msg")
                If File.GetLastWriteTimeUtc(old) < DateTime.UtcNow.AddMinutes(-1) Then
                    Try
                        File.Delete(old)
                    Catch ex As IOException
                    End Try
                End If
            Next
        End Sub
    End Class

    Friend Class FileListener
        Implements IXDListener

        Public Event MessageReceived As EventHandler(Of XDMessageEventArgs) Implements IXDListener.MessageReceived
        Private ReadOnly m_seen As New Dictionary(Of String, HashSet(Of String))
        Private ReadOnly m_timer As Timer

        Public Sub New()
            ' MessageReceived is raised on a thread-pool timer thread, about every 100 ms.
            ' XDMessaging's Compatibility mode instead delivers through window messages on the
            ' thread that owns the listener.
            m_timer = New Timer(AddressOf Poll, Nothing, 100, 100)
        End Sub

        Public Sub RegisterChannel(ByVal channelName As String) Implements IXDListener.RegisterChannel
            SyncLock m_seen
                m_seen(channelName) = New HashSet(Of String)(Directory.GetFiles(XDMessagingClient.ChannelFolder(channelName), "*.msg"))
            End SyncLock
        End Sub

        Public Sub UnRegisterChannel(ByVal channelName As String) Implements IXDListener.UnRegisterChannel
            SyncLock m_seen
                m_seen.Remove(channelName)
            End SyncLock
        End Sub

        Private Sub Poll(ByVal state As Object)
            SyncLock m_seen
                For Each channel As KeyValuePair(Of String, HashSet(Of String)) In m_seen
                    Dim files() As String = Directory.GetFiles(XDMessagingClient.ChannelFolder(channel.Key), "*.msg")
                    Array.Sort(files, StringComparer.Ordinal)
                    For Each file As String In files
                        If channel.Value.Add(file) Then
                            Dim message As String
                            Try
                                message = IO.File.ReadAllText(file)
                            Catch ex As IOException
                                Continue For
                            End Try
                            RaiseEvent MessageReceived(Me, New XDMessageEventArgs With {.DataGram = New DataGram With {.Message = message}})
                        End If
                    Next
                Next
            End SyncLock
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_timer.Dispose()
        End Sub
    End Class
End Namespace
