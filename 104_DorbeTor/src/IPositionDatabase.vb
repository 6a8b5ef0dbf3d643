' Declares one method, AddAutoTradePositionATM, which takes a profile, method, broker, account,
' instrument, ATM date, quantity, quantity percent, and a status code with details.
Imports System
Imports System.Runtime.InteropServices

<Guid("B95CA7CD-ACB1-491B-A524-375C822B5639")>
Public Interface IPositionDatabase
#Region " Methods "

    Sub AddAutoTradePositionATM(ByVal sProfile As String, sMethod As String, ByVal sBroker As String, ByVal sAccount As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal dATMDate As Date, ByVal nQuantity As Integer, ByVal fQuantityPerc As Single, ByVal sStatusCode As String, ByVal sStatusDetails As String)

#End Region
End Interface
