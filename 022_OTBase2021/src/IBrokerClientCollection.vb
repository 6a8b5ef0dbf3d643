' Contract for a set of broker clients keyed by broker name, with add, remove, lookup, a default
' indexer by name, and all clients returned as an array.
Imports System.Runtime.InteropServices
<GuidAttribute("8468C8C9-E635-4024-BD5D-8059424E6546")> _
Public Interface IBrokerClientCollection
    Sub ClearClients()
    Sub RemoveClient(ByVal sBrokerName As String)
    Function ContainsClient(ByVal sBrokerName As String) As Boolean
    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)
    Default Property Client(ByVal sBrokerName As String) As IBrokerClient
    ReadOnly Property Clients() As IBrokerClient()
    ReadOnly Property NumClients() As Integer
End Interface
