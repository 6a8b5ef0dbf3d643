Imports System.Runtime.InteropServices

''' <summary>
''' The default Client property is writable as well as readable, so assigning through it goes
''' through the same name key as AddClient.
''' </summary>
<Guid("B1159D3C-EC5A-4521-9DFC-D100018CD3F3")> Public Interface IBrokerClientCollection

    'Used to clear the collection
    Sub ClearClients()
    Sub RemoveClient(ByVal sBrokerName As String)
    Function ContainsClient(ByVal sBrokerName As String) As Boolean

    'Used to add a client to the collection =(BrokerName, BrokerClient)
    Sub AddClient(ByVal sBrokerName As String, ByVal oBrokerClient As IBrokerClient)

    'Here is the collection
    Default Property Client(ByVal sBrokerName As String) As IBrokerClient

    ReadOnly Property Clients() As IBrokerClient()

    'Here is the number of clients
    ReadOnly Property NumClients() As Integer

End Interface
