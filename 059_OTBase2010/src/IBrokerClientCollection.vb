' Holds broker clients keyed by broker name, with add, remove, contains, clear and an indexer;
' Clients returns them as an array.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("AE1FD90D-7E20-400B-9383-1CAA5CEE54F6")> _
Public Interface IBrokerClientCollection
    Sub ClearClients()
    Sub RemoveClient(ByVal sBrokerName As String)
    Function ContainsClient(ByVal sBrokerName As String) As Boolean
    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)

    Default Property Client(ByVal sBrokerName As String) As IBrokerClient
    ReadOnly Property Clients() As IBrokerClient()
    ReadOnly Property NumClients() As Integer
End Interface
