' Stand-in for the XDMessaging library: only the broadcaster interface that SolmeMex calls. The
' caller (the Outlook add-in, here the example program) hands in the instance.
Namespace XDMessaging
    Public Interface IXDBroadcaster
        Sub SendToChannel(channelName As String, message As String)
    End Interface
End Namespace
