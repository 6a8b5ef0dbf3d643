' Implementers receive calls when an IOTGraph is added, deleted or changed, and expose graph bytes
' and an integer tag.
Imports System.Runtime.InteropServices

<Guid("2CF09CB0-54CB-4A2F-90F1-324B435B7A59")> _
Public Interface IOTGraphNotify
    Sub NotifyGraphAdded(ByVal oGraph As IOTGraph)
    Sub NotifyGraphDeleted(ByVal oGraph As IOTGraph)
    Sub NotifyGraphChanged(ByVal oGraph As IOTGraph)
    Function GraphData() As Byte()
    Property Tag() As Integer
End Interface
