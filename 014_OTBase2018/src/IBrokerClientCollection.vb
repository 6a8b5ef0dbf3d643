' Stores broker clients keyed by broker name. The default indexer gets or sets a client by name,
' and Clients returns them as an array whose length NumClients reports.
Imports System.Runtime.InteropServices

<Guid("93782F9D-5A43-45D9-A7C6-FB75CB900431")>
Public Interface IBrokerClientCollection
    Sub ClearClients()
    Sub RemoveClient(ByVal sBrokerName As String)
    Function ContainsClient(ByVal sBrokerName As String) As Boolean
    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)
    Default Property Client(ByVal sBrokerName As String) As IBrokerClient
    ReadOnly Property Clients() As IBrokerClient()
    ReadOnly Property NumClients() As Integer

End Interface
