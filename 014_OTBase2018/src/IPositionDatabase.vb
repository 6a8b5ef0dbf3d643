' Declares persistence for automated-trading positions through a single method. Each call records
' one entry from profile, method, broker, account, instrument, ATM date, quantity as both a whole
' number and a percentage, and a status code with details.
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid gives the interface a fixed COM identity.
''' </summary>
<Guid("6EA6E437-4A4E-426B-AAB3-FBEE3285FC27")> Public Interface IPositionDatabase

    '==========================================================================================================
    ' Automated trading positions
    '----------------------------------------------------------------------------------------------------------
    ' Add a new entry in DB table tblAutoTradePosition for ATMDate 
    '==========================================================================================================
    Sub AddAutoTradePositionATM(ByVal sProfile As String, ByVal sMethod As String, _
                                ByVal sBroker As String, ByVal sAccount As String, _
                                ByVal sSymbol As String, ByVal sCountry As String, _
                                ByVal nSymbolType As enuSymbolType,
                                ByVal dATMDate As Date, ByVal nQuantity As Integer,
                                ByVal fQuantityPerc As Single, _
                                ByVal sStatusCode As String, ByVal sStatusDetails As String)

End Interface
