''' <summary>
''' Commitments of Traders data of one commodity, as the host's data provider hands it to
''' COTDPBase. The host fills it; EldeLin only declares its shape.
''' </summary>
Public MustInherit Class CCOTCommodityDataBase
    Implements IOTCOTCommodityData

    Public MustOverride ReadOnly Property Commodity() As String Implements IOTCOTCommodityData.Commodity
    Public MustOverride ReadOnly Property Exchange() As String Implements IOTCOTCommodityData.Exchange
    Public MustOverride ReadOnly Property Description() As String Implements IOTCOTCommodityData.Description
    Public MustOverride ReadOnly Property NumRecs() As Integer
    Public MustOverride ReadOnly Property [Date](ByVal nRec As Integer) As Date
    Public MustOverride ReadOnly Property CommercialLong(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property CommercialShort(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property NonCommercialLong(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property NonCommercialShort(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property UnreportableLong(ByVal nRec As Integer) As Single
    Public MustOverride ReadOnly Property UnreportableShort(ByVal nRec As Integer) As Single

End Class
