Imports System.Runtime.InteropServices

' should probably change this to the observer design pattern, but given that it was
' originally COM I'm not going to get complicated
<GuidAttribute("A3FB41E3-9173-4A05-B2BC-ACFC805E36D7")> _
Public Interface IAccountEventsNotify

  'Account events
  Sub AccountAdded(ByVal oAccount As IAccount)
  Sub AccountRemoved(ByVal oAccount As IAccount)
  Sub AccountUpdated(ByVal oAccount As IAccount)
  Sub AccountChanged(ByVal oAccount As IAccount)
  Sub AccountDefaultChanged(ByVal oAccount As IAccount)
  Sub EquityCurveUpdated(ByVal oAccount As IAccount)

  ''' <summary>
  ''' Every callback above receives only the affected IAccount. Subscribers re-read any state they
  ''' need from it.
  ''' </summary>
  ReadOnly Property Name() As String

End Interface
