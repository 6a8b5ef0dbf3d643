' Abstract seasonality base: subclasses supply record count, commodity and Single data; only
' Commodity is bound to IOTSeasonalityData.
Option Strict Off
Option Explicit On

Public MustInherit Class CSeasonalityBase
	Implements IOTSeasonalityData
	

    Public MustOverride ReadOnly Property NumRecs() As Integer

    Public MustOverride ReadOnly Property Commodity() As String Implements IOTSeasonalityData.Commodity

    Public MustOverride ReadOnly Property Data() As Single()

End Class
