' Declares a COM-visible brokerage contract. It covers broker and account management, trade plan
' creation and closing, queries for open orders, positions and active trade plans, and per-account
' counts. Most members identify an account by broker name plus account name, and an instrument by
' symbol, country, exchange and symbol type. Members that can fail return a Boolean and pass text
' back through a ByRef sError argument.
Imports System.Runtime.InteropServices

<Guid("F1A7BBA0-664B-45D6-835C-63247D1E2558")> _
Public Interface INSBrokerage

    ' ----- Global Brokerage functions -------------
    Function BrokerList(ByRef asBrokers() As String) As Integer
    ''' <summary>
    ''' To read sError back, the caller must pass a String variable, because a literal or expression
    ''' given to a ByRef parameter is copied to a temporary.
    ''' </summary>
    Function SetDefaultBroker(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function BrokerageDBPath() As String
    Function Connected(ByVal sBroker As String) As Boolean
    ''' <summary>
    ''' Closing widens in scope across these three members: one instrument, then one named account,
    ''' then everything. None of them takes a broker name.
    ''' </summary>
    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    ''' <summary>
    ''' Quantity is a Single, so fractional amounts can be expressed.
    ''' </summary>
    Function CreateTradePlan(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Takes the same arguments as CreateTradePlan except fQuantity.
    ''' </summary>
    Function CreateTradePlanEx(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByRef sError As String) As Boolean
    Function Account(ByVal sBroker As String, ByVal sAccountName As String) As IAccount
    ''' <summary>
    ''' tCommissions is an interface reference passed ByRef, so an implementation may replace the
    ''' caller's reference as well as use it.
    ''' </summary>
    Function AddAccount(ByVal sBroker As String, ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef tCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
    Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

    ''' <summary>
    ''' Gives two outputs: the Integer result and the aoOpenOrders array, which is filled through
    ''' ByRef.
    ''' </summary>
    Function OpenOrders(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                             ByVal nSymbolType As enuSymbolType, ByRef aoOpenOrders() As IOrder) As Integer

    ''' <summary>
    ''' Returns an IPositionManager directly, with no sError channel, unlike the Boolean members
    ''' above.
    ''' </summary>
    Function OpenPosition(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                             ByVal nSymbolType As enuSymbolType) As IPositionManager

    ''' <summary>
    ''' Uses the same instrument arguments as OpenPosition but returns an ITradePlan.
    ''' </summary>
    Function ActiveTradeplan(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                             ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' Four ByRef arrays describe each instrument by the same four fields that the
    ''' single-instrument members take as separate arguments.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function AccountNames(ByVal sBroker As String, ByRef asAccountNames() As String) As Integer
    Function OpenPositionSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function OpenOrderSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' These counters all take only a broker and an account name and return an Integer.
    ''' </summary>
    Function NumActiveTradeplans(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumOpenPositions(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumOpenOrders(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsLong(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsActive(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsPending(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    ''' <summary>
    ''' Both return a String for a single broker, with no account argument.
    ''' </summary>
    Function DefaultAccount(ByVal sBroker As String) As String
    Function DefaultRoute(ByVal sBroker As String) As String

    ''' <summary>
    ''' The only screen-display member here, and it is scoped by broker alone.
    ''' </summary>
    Sub ShowPositions(ByVal sBroker As String)

    ' Tradeplan related functions
    Function TradeplanState(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlan.TypeTradePlanState

    ' ----- Properties -----------------------------
    ReadOnly Property CurrentBroker As String

End Interface
