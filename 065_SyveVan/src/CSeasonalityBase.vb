' Abstract base where subclasses supply a commodity name, which answers
' IOTSeasonalityData.Commodity, plus a Single data array and a record count.
Option Explicit On

Public MustInherit Class CSeasonalityBase
   Implements IOTSeasonalityData


#Region "IOTSeasonalityData"
    Public MustOverride ReadOnly Property Commodity() As String Implements IOTSeasonalityData.Commodity
    Public MustOverride ReadOnly Property Data() As Single()
    Public MustOverride ReadOnly Property NumRecs() As Integer
#End Region

End Class
