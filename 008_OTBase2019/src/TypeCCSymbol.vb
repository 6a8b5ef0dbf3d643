' Pairs an IOTDP object with a Date value.
Imports System.Runtime.InteropServices

<Guid("5062A3CA-FD5C-4375-9229-443D0DA59F01")> _
Public Structure TypeCCSymbol
    Public dp As IOTDP
    Public fnDate As Date
End Structure
