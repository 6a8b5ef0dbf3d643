' Brokerage layer: broker selection and connection, trade plan creation and closing, account
' management, and queries for orders, positions and active trade plans per broker and account.
' Most calls identify a security by symbol, country, exchange and symbol type, but the two
' CreateTradePlan calls take only symbol and country. Every Boolean-returning method except
' Connected also takes ByRef sError for a message. Every method with ByRef array parameters
' returns an Integer.
Imports System.Runtime.InteropServices

<GuidAttribute("8D972EDB-A300-4B6F-AF0E-FA0E585A2B05")> _
Public Interface INSBrokerage

#Region "Methods"

    'General
    Function BrokerList(ByRef asBrokers() As String) As Integer
    Function SetDefaultBroker(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function BrokerageDBPath() As String
    ''' <summary>
    ''' Takes only a broker name and, unlike the other Boolean calls here, has no sError parameter.
    ''' </summary>
    Function Connected(ByVal sBroker As String) As Boolean

    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    ''' <summary>
    ''' CreateTradePlan takes an explicit fQuantity; CreateTradePlanEx below has the same parameters
    ''' without it.
    ''' </summary>
    Function CreateTradePlan(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    Function CreateTradePlanEx(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByRef sError As String) As Boolean

    'Account
    Function Account(ByVal sBroker As String, ByVal sAccountName As String) As IAccount
    ''' <summary>
    ''' Cash and margin are Doubles, commissions come as an ICommissions passed ByRef, and
    ''' bDefaultAccount is supplied at creation time.
    ''' </summary>
    Function AddAccount(ByVal sBroker As String, ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef tCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
    Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean


    'Orders
    Function OpenOrders(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOpenOrders() As IOrder) As Integer

    'Positions
    Function OpenPosition(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    ''' <summary>
    ''' OpenPosition and ActiveTradeplan return a single object for one security, where the list
    ''' queries below cover a whole account.
    ''' </summary>
    Function ActiveTradeplan(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan

    'Miscelanneous
    Function ActiveTradeplanSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function AccountNames(ByVal sBroker As String, ByRef asAccountNames() As String) As Integer
    ''' <summary>
    ''' Each part of a security's identity comes back in its own ByRef array: symbols, countries,
    ''' exchanges and symbol types. OpenOrderSymbols uses the same shape.
    ''' </summary>
    Function OpenPositionSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function OpenOrderSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    ''' <summary>
    ''' The Num counters take only broker and account and return a plain Integer, with no
    ''' per-security filter.
    ''' </summary>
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
    ''' Unlike the other per-security calls, this also takes periodicity and compression, and it
    ''' returns ITradePlan.TypeTradePlanState rather than an interface object.
    ''' </summary>
    Function TradeplanState(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlan.TypeTradePlanState


#End Region

#Region "Properties"

    ''' <summary>
    ''' Read-only on this interface, so callers cannot set the broker through it.
    ''' </summary>
    ReadOnly Property CurrentBroker() As String

#End Region


End Interface
