' Broker-facing contract keyed by broker name and account name. It lists brokers and accounts,
' adds, deletes and resets accounts, and creates and closes trade plans. It also queries open
' orders, positions and active trade plans for a symbol key. Boolean operations report a message
' through a ByRef sError string. Listing functions fill ByRef arrays and return an Integer. The
' symbol-listing variants fill four arrays that together give the symbol, country, exchange and
' type key used by the per-symbol queries.
Imports System.Runtime.InteropServices

<Guid("A17931CB-8A47-4EBD-BED4-85EAE9BA7352")> _
Public Interface INSBrokerage

    ''' <summary>
    ''' Brokers come back in the ByRef array, not in the return value.
    ''' </summary>
    Function BrokerList(ByRef asBrokers() As String) As Integer
    Function SetDefaultBroker(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function BrokerageDBPath() As String
    Function Connected(ByVal sBroker As String) As Boolean
    ''' <summary>
    ''' Closing works at three scopes: one symbol, one account, or everything.
    ''' </summary>
    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    ''' <summary>
    ''' Creation takes only symbol and country, with no exchange or symbol type, unlike the
    ''' per-symbol queries.
    ''' </summary>
    Function CreateTradePlan(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Same arguments as CreateTradePlan except that no fQuantity is passed.
    ''' </summary>
    Function CreateTradePlanEx(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByRef sError As String) As Boolean
    Function Account(ByVal sBroker As String, ByVal sAccountName As String) As IAccount
    ''' <summary>
    ''' tCommissions is passed ByRef as the ICommissions interface along with starting cash and
    ''' margin.
    ''' </summary>
    Function AddAccount(ByVal sBroker As String, ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef tCommissions As OTBase2018.ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
    Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function OpenOrders(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOpenOrders() As IOrder) As Integer
    Function OpenPosition(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    Function ActiveTradeplan(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' These four ByRef arrays together carry the symbol key for each active trade plan.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function AccountNames(ByVal sBroker As String, ByRef asAccountNames() As String) As Integer
    Function OpenPositionSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function OpenOrderSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    ''' <summary>
    ''' Count queries take only broker and account, so each covers a whole account rather than one
    ''' symbol.
    ''' </summary>
    Function NumActiveTradeplans(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumOpenPositions(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumOpenOrders(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsLong(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsActive(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsPending(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' Defaults are looked up per broker, while SetDefaultBroker sets broker and account in one
    ''' call.
    ''' </summary>
    Function DefaultAccount(ByVal sBroker As String) As String
    Function DefaultRoute(ByVal sBroker As String) As String

    Sub ShowPositions(ByVal sBroker As String)

    ''' <summary>
    ''' Unlike the other per-symbol queries, this one also takes periodicity and compression.
    ''' </summary>
    Function TradeplanState(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlan.TypeTradePlanState
    ''' <summary>
    ''' Read-only through this interface.
    ''' </summary>
    ReadOnly Property CurrentBroker() As String

End Interface
