''' <summary>
''' Data holder for a market state; StateIndex starts at -1, strings empty.
''' </summary>
Public Class COmniFundsMarketState
    Public StateIndex As Integer = -1
    Public MarketStateName As String = ""
    Public VBAIndicator As String = ""
    Public MarketSymbol As String = ""
End Class
