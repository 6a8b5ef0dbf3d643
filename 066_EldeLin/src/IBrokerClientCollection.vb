' Contract for a set of IBrokerClient objects keyed by broker name string, supporting add, remove,
' lookup, clear, a default keyed property and array or count access.
Imports System.Runtime.InteropServices

<Guid("1A066B9A-6693-465B-83F2-D5C17117929F")> _
Public Interface IBrokerClientCollection
    Sub ClearClients()

    Sub RemoveClient(ByVal sBrokerName As String)
    Function ContainsClient(ByVal sBrokerName As String) As Boolean

    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)

    Default Property Client(ByVal sBrokerName As String) As IBrokerClient
    ReadOnly Property Clients() As IBrokerClient()
    ReadOnly Property NumClients() As Integer
End Interface
