' Declares two broker contracts. INSBrokerComm takes plotting and position-marking calls.
' INSBrokerage is keyed by broker name, usually an account name, and often the four-part symbol
' key; it covers broker and account setup, trade plans, orders, positions and counts. Calls that
' can fail return Boolean and take a ByRef sError, and list queries fill ByRef arrays while
' returning an Integer.
Imports OpenTick

#Region " Interfaces "
<System.Runtime.InteropServices.Guid("FDCC207C-E4C7-462E-9C2C-4AD08B300EB2")> Public Interface INSBrokerComm
    Sub PlotSecurity(ByVal oSymbol As INSSymbol)
    ''' <summary>
    ''' Keyed by the symbol string alone, with no country, exchange or symbol type.
    ''' </summary>
    Sub SetPositionInFL(ByVal sSymbol As String, ByVal nPosition As enuOrderTransactions)
    Sub ResetAllPositionsInFL()
End Interface

<System.Runtime.InteropServices.Guid("5BAAD3A6-D23F-47DA-B0CC-CDFBE900A347")> Public Interface INSBrokerage
    Function BrokerList(ByRef asBrokers() As String) As Integer
    Function SetDefaultBroker(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function BrokerageDBPath() As String
    Function Connected(ByVal sBroker As String) As Boolean
    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    ''' <summary>
    ''' CreateTradePlan and CreateTradePlanEx take the same arguments except fQuantity, which only
    ''' this one takes. Both identify the symbol by symbol and country only.
    ''' </summary>
    Function CreateTradePlan(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    Function CreateTradePlanEx(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByRef sError As String) As Boolean
    Function Account(ByVal sBroker As String, ByVal sAccountName As String) As IAccount
    ''' <summary>
    ''' tCommissions is passed ByRef, so the callee may replace the caller's ICommissions reference.
    ''' </summary>
    Function AddAccount(ByVal sBroker As String, ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef tCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
    Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' aoOpenOrders is ByRef so the implementation can size it, and the Integer result comes back
    ''' beside it.
    ''' </summary>
    Function OpenOrders(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOpenOrders() As IOrder) As Integer
    ''' <summary>
    ''' OpenPosition and ActiveTradeplan each return one object for the full key instead of filling
    ''' arrays.
    ''' </summary>
    Function OpenPosition(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    Function ActiveTradeplan(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' The four symbol-key arrays come back ByRef together with an Integer result;
    ''' OpenPositionSymbols and OpenOrderSymbols use the same shape.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function AccountNames(ByVal sBroker As String, ByRef asAccountNames() As String) As Integer
    Function OpenPositionSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function OpenOrderSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function NumActiveTradeplans(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumOpenPositions(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumOpenOrders(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsLong(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsActive(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsPending(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function DefaultAccount(ByVal sBroker As String) As String
    Function DefaultRoute(ByVal sBroker As String) As String
    Sub ShowPositions(ByVal sBroker As String)
    ''' <summary>
    ''' Returns ITradePlan.TypeTradePlanState as its value. Beyond the usual broker, account and
    ''' symbol key, it takes periodicity and compression.
    ''' </summary>
    Function TradeplanState(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlan.TypeTradePlanState
    ReadOnly Property CurrentBroker() As String
End Interface
#End Region
