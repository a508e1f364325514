' Integer-backed connection states, running from Closed (0) through resolving, connecting and
' connected to Error (9).
Namespace EvmeNia.MultipleCommunication
    Friend Enum MCommunicationStates As Integer
        Closed = 0
        Open = 1
        Listening = 2
        ConnectionPending = 3
        ResolvingHost = 4
        HostResolved = 5
        Connecting = 6
        Connected = 7
        Closing = 8
        [Error] = 9
    End Enum
End Namespace
