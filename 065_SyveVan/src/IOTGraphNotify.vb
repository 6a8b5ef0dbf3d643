' Declares COM-visible callbacks that each take an IOTGraph for an added, deleted or changed
' graph, plus a byte-array GraphData function and an integer Tag property.
Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.Guid("A841ED10-067D-46AE-B0A7-98EF373DDC82")> _
Public Interface IOTGraphNotify
   Sub NotifyGraphAdded(ByVal oGraph As IOTGraph)
   Sub NotifyGraphDeleted(ByVal oGraph As IOTGraph)
   Sub NotifyGraphChanged(ByVal oGraph As IOTGraph)
   Function GraphData() As Byte()
   Property Tag() As Integer
End Interface
