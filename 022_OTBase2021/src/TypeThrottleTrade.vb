#Region " Trading Records "

''' <summary>
''' No field here has a MarshalAs attribute, so every field uses the default interop mapping.
''' </summary>
<System.Runtime.InteropServices.Guid("B8CCBADC-461C-4C82-AFF6-12349DD0CDD7")> _
Public Structure TypeThrottleTrade
	Dim sBroker As String
	Dim sAccount As String
	Dim oSymbol As tSymbol			'Minimum: Symbol Type, Symbol, Country.
	Dim nPeriodicity As enuPeriodicity
	Dim nCompression As Short
	Dim sThrottleID As String	'S-L-H-R-V for Stop Loss (on the same letter), Limit (on the same letter) and Force-exit (current letter), Replace
	Dim nQuantity As Integer
    Dim dLastPrice As Double
	Dim bLong As Boolean
	Dim dChokeStop As Double
    Dim dChokeUpdate As Date
    Dim dFundsNeeded As Double
    Dim dMargin As Double
	Dim bTrade As Boolean
    Dim sTradePlan As String
    Dim bOption As Boolean
End Structure


#End Region
