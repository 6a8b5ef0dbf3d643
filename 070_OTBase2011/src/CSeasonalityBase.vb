' Declares an abstract seasonality source. Subclasses must supply a commodity name, a Single data
' array and a record count, and these are exposed through IOTSeasonalityData.
Option Strict Off
Option Explicit On

Public MustInherit Class CSeasonalityBase
    Implements IOTSeasonalityData

    Public MustOverride ReadOnly Property Commodity() As String Implements IOTSeasonalityData.Commodity
    Public MustOverride ReadOnly Property Data() As Single() Implements IOTSeasonalityData.Data
    Public MustOverride ReadOnly Property NumRecs() As Integer Implements IOTSeasonalityData.NumRecs


End Class
