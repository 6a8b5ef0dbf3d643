' Pairs an IOTDP object with a date value.
Imports System.Runtime.InteropServices

<Guid("C00A4787-B001-4FBF-8C50-8AFA6FBD2453")> _
    Public Structure TypeCCSymbol
    Public dp As IOTDP
    Public fnDate As Date
End Structure
