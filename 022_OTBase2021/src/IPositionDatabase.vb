' Exposes a single write call that records an auto-trade position entry for a profile, method,
' broker, account and symbol, with a date, a quantity and a quantity percentage, and a status code
' with details.
Imports System.Runtime.InteropServices
<Guid("045FE74A-1552-4F34-A87E-A099D9434400")> _
Public Interface IPositionDatabase
    ''' <summary>
    ''' nQuantity is an Integer, unlike the Single quantities of IOrder and IPosition.
    ''' </summary>
    Sub AddAutoTradePositionATM(ByVal sProfile As String, _
                              ByVal sMethod As String, _
                              ByVal sBroker As String, _
                              ByVal sAccount As String, _
                              ByVal sSymbol As String, _
                              ByVal sCountry As String, _
                              ByVal nSymbolType As enuSymbolType, _
                              ByVal dATMDate As Date, _
                              ByVal nQuantity As Integer, _
                              ByVal fQuantityPerc As Single, _
                              ByVal sStatusCode As String, _
                              ByVal sStatusDetails As String)
End Interface
