' Abstract base that maps three read-only members (a Single array, a record count and a commodity
' string) onto IOTSeasonalityData for subclasses to supply.
Option Strict On
Option Explicit On

Public MustInherit Class CSeasonalityBase
    Implements IOTSeasonalityData

    Public MustOverride ReadOnly Property Data() As Single() Implements IOTSeasonalityData.Data
    Public MustOverride ReadOnly Property NumRecs() As Integer Implements IOTSeasonalityData.NumRecs
    Public MustOverride ReadOnly Property Commodity() As String Implements IOTSeasonalityData.Commodity

End Class
