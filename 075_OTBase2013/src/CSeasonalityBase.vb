''' <summary>
''' Abstract seasonality base: subclasses supply the commodity name (which also serves
''' IOTSeasonalityData), a Single array and a record count.
''' </summary>
Public MustInherit Class CSeasonalityBase
    Implements IOTSeasonalityData
    Protected Sub New()

    End Sub

    Public MustOverride ReadOnly Property Commodity() As String Implements IOTSeasonalityData.Commodity

    Public MustOverride ReadOnly Property Data() As Single()

    Public MustOverride ReadOnly Property NumRecs() As Integer

End Class
