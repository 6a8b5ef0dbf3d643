''' <summary>
''' Callback for broker logon, connect and disconnect events, each naming the broker, with
''' Quotes-prefixed variants reported separately.
''' </summary>
<Runtime.InteropServices.Guid("E62DBF4A-462C-44A5-9FCD-238C75288883")>
Public Interface IBrokerEventsNotify

  ReadOnly Property Name As String 'Get own name
  Sub OnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
  Sub OnConnect(ByVal sBroker As String)
  Sub OnDisconnect(ByVal sBroker As String)
  Sub QuotesOnLogon(ByVal sBroker As String, ByVal bSucceeded As Boolean)
  Sub QuotesOnConnect(ByVal sBroker As String)
  Sub QuotesOnDisconnect(ByVal sBroker As String)


End Interface
