''' <summary>
''' Holds broker connections keyed by broker name: add, remove, test and clear entries, get or
''' replace a client by name, and read all clients as an array with a count;
''' IBrokerManager.BrokerClients exposes it.
''' </summary>
<System.Runtime.InteropServices.Guid("8A7595C9-B27E-4635-8873-FC600C6575FA")> _
Public Interface IBrokerClientCollection

#Region " IBrokerClientCollection Methods "

    Sub ClearClients()

    Sub RemoveClient(sBrokerName As String)

    Function ContainsClient(sBrokerName As String) As Boolean

    Sub AddClient(sBrokerName As String, oBrokerClient As IBrokerClient)

#End Region 'IBrokerClientCollection Methods

#Region " IBrokerClientCollection Properties "

    Property Client(sBrokerName As String) As IBrokerClient

    ReadOnly Property Clients As IBrokerClient()

    ReadOnly Property NumClients As Integer

#End Region 'IBrokerClientCollection Properties

End Interface
