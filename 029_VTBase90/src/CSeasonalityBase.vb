' Declares an abstract base that leaves the commodity name, data array and record count to
' subclasses, which thereby satisfy IOTSeasonalityData.
Imports System.Windows.Forms

#Region "CSeasonalityBase Class"

Public MustInherit Class CSeasonalityBase
    Implements IOTSeasonalityData

    Public MustOverride ReadOnly Property Commodity() As String Implements IOTSeasonalityData.Commodity
    Public MustOverride ReadOnly Property Data() As Single() Implements IOTSeasonalityData.Data
    Public MustOverride ReadOnly Property NumRecs() As Integer Implements IOTSeasonalityData.NumRecs

End Class

#End Region
