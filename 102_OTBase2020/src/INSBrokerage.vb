' A brokerage facade addressed by broker and account name. It lists brokers and accounts, creates,
' closes and queries trade plans, manages accounts, and reports open orders, positions and counts.
' Every call that takes a ByRef sError returns a Boolean, so a message can come back alongside the
' result.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices


<Guid("4F27158E-57A8-4C46-9E23-212F541B705D")>
Public Interface INSBrokerage

#Region "Brokers"
    ' Return the number of brokers
    Function BrokerList(ByRef asBrokers() As String) As Integer
#End Region

#Region "Methods"

    ''' <summary>
    ''' Sets the broker and the account in one call, so both are named together.
    ''' </summary>
    Function SetDefaultBroker(ByVal sBroker As String,
                              ByVal sAccountName As String,
                              ByRef sError As String) As Boolean

    'Db Path
    Function BrokerageDBPath() As String
    '*****************************************************************
    'Connected
    '*****************************************************************
    Function Connected(ByVal sBroker As String) As Boolean

    '*****************************************************************
    'TradePlan
    '*****************************************************************
    'TradePlan Function Close
    Function CloseTradePlan(ByVal sSymbol As String,
                            ByVal sCountry As String,
                            ByVal sExchange As String,
                            ByVal nSymbolType As enuSymbolType,
                            ByRef sError As String) As Boolean

    ' Close all trade plans in a given account and cancel all orders
    Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    ''' <summary>
    ''' Takes neither a broker nor an account, unlike CloseAllTradePlansInAccount, so its scope is
    ''' not narrowed by either.
    ''' </summary>
    Function CloseAllTradePlans(ByRef sError As String) As Boolean

    ''' <summary>
    ''' Identifies the symbol by symbol and country only, with no exchange or symbol type, unlike
    ''' CloseTradePlan and the query methods.
    ''' </summary>
    Function CreateTradePlan(ByVal sBroker As String,
                             ByVal sTemplate As String,
                             ByVal sAccountName As String,
                             ByVal sSymbol As String,
                             ByVal sCountry As String,
                             ByVal nOrderAction As IOrder.enuOrderAction,
                             ByVal fQuantity As Single,
                             ByRef sError As String) As Boolean

    ''' <summary>
    ''' Takes the same arguments as CreateTradePlan except fQuantity.
    ''' </summary>
    Function CreateTradePlanEx(ByVal sBroker As String,
                             ByVal sTemplate As String,
                             ByVal sAccountName As String,
                             ByVal sSymbol As String,
                             ByVal sCountry As String,
                             ByVal nOrderAction As IOrder.enuOrderAction,
                               ByRef sError As String) As Boolean
    '*****************************************************************
    'Account Functions
    '*****************************************************************
    Function Account(ByVal sBroker As String, ByVal sAccountName As String) As IAccount

    ''' <summary>
    ''' tCommissions is ByRef, so the implementation can replace the caller's ICommissions
    ''' reference.
    ''' </summary>
    Function AddAccount(ByVal sBroker As String, ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef tCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean

    ''' <summary>
    ''' Deleting and resetting both name the account by broker and account name and report through
    ''' sError.
    ''' </summary>
    Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

    Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    '*****************************************************************
    'Trade Orders Properties
    '*****************************************************************
    ' Open orders
    Function OpenOrders(ByVal sBroker As String,
                        ByVal sAccountName As String,
                        ByVal sSymbol As String,
                        ByVal sCountry As String,
                        ByVal sExchange As String,
                        ByVal nSymbolType As enuSymbolType,
                        ByRef aoOpenOrders() As IOrder) As Integer

    '*****************************************************************
    'Position Properties
    '*****************************************************************
    Function OpenPosition(ByVal sBroker As String,
                          ByVal sAccountName As String,
                          ByVal sSymbol As String,
                          ByVal sCountry As String,
                          ByVal sExchange As String,
                          ByVal nSymbolType As enuSymbolType) As IPositionManager

    ''' <summary>
    ''' Returns the ITradePlan for one fully identified symbol inside one broker account.
    ''' </summary>
    Function ActiveTradeplan(ByVal sBroker As String,
                             ByVal sAccountName As String,
                             ByVal sSymbol As String,
                             ByVal sCountry As String,
                             ByVal sExchange As String,
                             ByVal nSymbolType As enuSymbolType) As ITradePlan

    ''' <summary>
    ''' The four ByRef arrays carry the symbol, country, exchange and type fields that other calls
    ''' take as separate arguments; the Integer result comes with them.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' Follows the BrokerList pattern: a ByRef array of names plus an Integer result.
    ''' </summary>
    Function AccountNames(ByVal sBroker As String, ByRef asAccountNames() As String) As Integer
    '*****************************************************************
    'Tradeplan properties
    '*****************************************************************
    Function OpenPositionSymbols(ByVal sBroker As String,
                                 ByVal sAccountName As String,
                                 ByRef asSymbols() As String,
                                 ByRef asCountries() As String,
                                 ByRef asExchanges() As String,
                                 ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' Has the same shape as OpenPositionSymbols but covers symbols with open orders.
    ''' </summary>
    Function OpenOrderSymbols(ByVal sBroker As String,
                                 ByVal sAccountName As String,
                                 ByRef asSymbols() As String,
                                 ByRef asCountries() As String,
                                 ByRef asExchanges() As String,
                                 ByRef anSymbolTypes() As enuSymbolType) As Integer


    ''' <summary>
    ''' Each count below is scoped to one broker and one account name.
    ''' </summary>
    Function NumActiveTradeplans(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    Function NumOpenPositions(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    Function NumOpenOrders(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    Function NumPositionsLong(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    Function NumPositionsActive(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    Function NumPositionsPending(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    ''' <summary>
    ''' Both the default account and the default route are looked up per broker and returned as
    ''' strings.
    ''' </summary>
    Function DefaultAccount(ByVal sBroker As String) As String

    Function DefaultRoute(ByVal sBroker As String) As String

    Sub ShowPositions(ByVal sBroker As String)

    ''' <summary>
    ''' Unlike the other symbol queries, this one also takes periodicity and compression, and it
    ''' returns ITradePlan.TypeTradePlanState.
    ''' </summary>
    Function TradeplanState(ByVal sBroker As String,
                            ByVal sAccountName As String,
                              ByVal sSymbol As String,
                            ByVal sCountry As String,
                            ByVal sExchange As String,
                              ByVal nSymbolType As enuSymbolType,
                              ByVal nPeriodicity As enuPeriodicity,
                              ByVal nCompression As Short) As ITradePlan.TypeTradePlanState

    ''' <summary>
    ''' A read-only property placed in the Methods region; it takes no broker argument, unlike most
    ''' members.
    ''' </summary>
    ReadOnly Property CurrentBroker() As String
#End Region


End Interface
