' Example that plays the engine's side of Tutis (the maker's engine inside Outlook can't be had here):
' it listens on OutlookCommand, sends one command on TutisCommand and prints what Tutis answers.
'   mono TutisEngine.exe "<command>" [seconds]
' The command is the command character and its data, e.g. "0", "5" or
' "3Safeguard Send; SafeguardSend; 5.0.0; Delete Stale Emails; DeleteStaleEmails; 1.0.0".
' An empty command only listens (start it before Tutis to see what Tutis sends on start).
Imports XDMessaging

Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length < 1 Then
            Console.WriteLine("Usage: TutisEngine.exe ""<command>"" [seconds to listen, default 5]")
            Return 2
        End If
        Dim command As String = args(0)
        Dim seconds As Integer = 5
        If args.Length > 1 Then seconds = CInt(args(1))

        Dim client As New XDMessagingClient
        Dim listener As IXDListener = client.Listeners.GetListenerForMode(XDTransportMode.Compatibility)
        AddHandler listener.MessageReceived, Sub(sender, e)
                                                 Console.WriteLine(Now.ToString("HH:mm:ss.fff") & " " & e.DataGram.Channel & ": " & e.DataGram.Message)
                                             End Sub
        listener.RegisterChannel("OutlookCommand")

        If command <> "" Then
            client.Broadcasters.GetBroadcasterForMode(XDTransportMode.Compatibility).SendToChannel("TutisCommand", command)
            Console.WriteLine(Now.ToString("HH:mm:ss.fff") & " sent on TutisCommand: " & command)
        End If

        Threading.Thread.Sleep(seconds * 1000)
        listener.Dispose()
        Return 0
    End Function

End Module
