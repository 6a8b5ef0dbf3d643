' Describes one commodity by its code, its exchange and its description text.
Imports System.Runtime.InteropServices

<Guid("4DE5E11F-F0FA-42D0-A937-A18946B86510")> _
Public Interface IOTCOTCommodityData
    ReadOnly Property Commodity() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Description() As String

End Interface
