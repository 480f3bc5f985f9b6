' Stand-in for the product's Outlook add-in: sends the message given on its command line (if
' any) to TutisCommand and prints each message that arrives on OutlookCommand, one a line, for
' the number of seconds given second (5 by default).
Imports XDMessaging

Module Outlook
    Sub Main(ByVal args() As String)
        Dim client As New XDMessagingClient()
        Dim listener As IXDListener = client.Listeners.GetListenerForMode(XDTransportMode.Compatibility)
        AddHandler listener.MessageReceived, Sub(sender, e) Console.WriteLine(e.DataGram.Message)
        listener.RegisterChannel("OutlookCommand")
        If args.Length > 0 AndAlso args(0) <> "" Then
            client.Broadcasters.GetBroadcasterForMode(XDTransportMode.Compatibility).SendToChannel("TutisCommand", args(0))
        End If
        Threading.Thread.Sleep(1000 * If(args.Length > 1, CInt(args(1)), 5))
        listener.Dispose()
    End Sub
End Module
