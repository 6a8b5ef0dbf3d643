' Declares read-only commodity, exchange and description strings for one commodity.
Imports System.Runtime.InteropServices

<Guid("F0F2A5AA-B285-47A3-8147-F6A1FEA4AC6D")> _
Public Interface IOTCOTCommodityData
    ReadOnly Property Commodity() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Description() As String
End Interface
