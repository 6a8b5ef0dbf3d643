''' <summary>
''' Seasonal data for one commodity. Derived classes provide the record count, the values and the
''' name.
''' </summary>
Public MustInherit Class CSeasonalityBase
    Implements IOTSeasonalityData

    ' Get the number of records
    Public MustOverride ReadOnly Property NumRecs() As Integer Implements IOTSeasonalityData.NumRecs
    ' Return the seasonality data array
    Public MustOverride ReadOnly Property Data() As Single() Implements IOTSeasonalityData.Data
    ' Return the seasonlity name
    Public MustOverride ReadOnly Property Commodity() As String Implements IOTSeasonalityData.Commodity
End Class
