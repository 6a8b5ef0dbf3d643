' Abstract base that binds three read-only members (commodity name, a Single array and a record
' count) to IOTSeasonalityData, leaving their values to derived classes.
Option Strict On

Public MustInherit Class CSeasonalityBase
    Implements IOTSeasonalityData

    Public MustOverride ReadOnly Property Commodity() As String Implements IOTSeasonalityData.Commodity

    Public MustOverride ReadOnly Property Data() As Single() Implements IOTSeasonalityData.Data

    Public MustOverride ReadOnly Property NumRecs() As Integer Implements IOTSeasonalityData.NumRecs

End Class
