' Declares a read-only COM-visible view of one commodity record: its commodity, exchange and
' description strings.
Imports System.Runtime.InteropServices

' GUID for the Interface ----> IOTCOTCommodityData
<Guid("DE01ED41-58E2-46A9-AC15-178534C99874")> Public Interface IOTCOTCommodityData

    ReadOnly Property Commodity() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Description() As String

End Interface
