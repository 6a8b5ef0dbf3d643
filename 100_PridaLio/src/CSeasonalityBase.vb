' Abstract base that binds three must-override read-only properties (data array, commodity and
' record count) to the IOTSeasonalityData interface.
Option Strict On
Option Explicit On

Public MustInherit Class CSeasonalityBase
    Implements IOTSeasonalityData
    MustOverride ReadOnly Property Data() As Single() Implements IOTSeasonalityData.Data
    MustOverride ReadOnly Property Commodity() As String Implements IOTSeasonalityData.Commodity
    MustOverride ReadOnly Property NumRecs() As Integer Implements IOTSeasonalityData.NumRecs
End Class
