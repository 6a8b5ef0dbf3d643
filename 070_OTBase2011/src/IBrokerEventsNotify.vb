''' <summary>
''' Callback sink for broker connection state: logon results, connects and disconnects, each given
''' the broker name, with a parallel set of Quotes methods; Name identifies the sink.
''' </summary>
<System.Runtime.InteropServices.Guid("E1902B13-F8C3-41D0-9DFA-83D4CC4ECF39")> _
Public Interface IBrokerEventsNotify

#Region " Properties "

    ReadOnly Property Name() As String

#End Region 'Properties

#Region " Methods "

    Sub OnLogon(ByVal sBroker As String, bSucceeded As Boolean)

    Sub OnConnect(ByVal sBroker As String)

    Sub OnDisconnect(ByVal sBroker As String)

    Sub QuotesOnLogon(ByVal sBroker As String, bSucceeded As Boolean)

    Sub QuotesOnConnect(ByVal sBroker As String)

    Sub QuotesOnDisconnect(ByVal sBroker As String)

#End Region 'Methods

End Interface
