' Declares callbacks for a graph being added, deleted or changed, along with a raw Byte array from
' GraphData and an Integer Tag.
Imports System
Imports System.Runtime.InteropServices

<Guid("2C71B0B7-375B-47B3-A6C0-EBAC3D3AFB99")> Public Interface IOTGraphNotify
    Sub NotifyGraphAdded(ByVal oGraph As IOTGraph)
    Sub NotifyGraphDeleted(ByVal oGraph As IOTGraph)
    Sub NotifyGraphChanged(ByVal oGraph As IOTGraph)

    Function GraphData() As Byte()


    Property Tag() As Integer

End Interface
