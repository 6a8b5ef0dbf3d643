''' <summary>
''' Supplies read-only commodity, exchange and description strings for one commodity record.
''' </summary>
<Runtime.InteropServices.Guid("43825702-A0A0-492E-B85D-91A23454DA14")> _
Public Interface IOTCOTCommodityData

    ReadOnly Property Commodity() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property Description() As String

End Interface
