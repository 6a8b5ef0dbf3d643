''' <summary>
''' Describes a registry of broker clients keyed by broker name, with add, remove, lookup and clear,
''' a default indexer, and the clients as an array with a count.
''' </summary>
<Runtime.InteropServices.Guid("FFA10C53-79DE-4AF0-A2BA-DC4E56FD7F95")>
Public Interface IBrokerClientCollection

  Sub ClearClients()
  Sub RemoveClient(ByVal sBrokerName As String)
  Function ContainsClient(ByVal sBrokerName As String) As Boolean
  Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)

  Default Property Client(ByVal sBrokerName As String) As IBrokerClient
  ReadOnly Property Clients() As IBrokerClient()
  ReadOnly Property NumClients As Integer

End Interface
