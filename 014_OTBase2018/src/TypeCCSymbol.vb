' Pairs an IOTDP data object with a single date value.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("56A20D80-CB65-40A0-ACEE-CE545B3F16D6")> _
Public Structure TypeCCSymbol
    Public dp As IOTDP
    Public fnDate As Date
End Structure
