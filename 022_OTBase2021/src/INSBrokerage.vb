Imports System.Runtime.InteropServices

''' <summary>
''' The GUID fixes the COM identity. Members bind by declaration order, so new functions go at
''' the end.
''' </summary>
<GuidAttribute("1E71DFED-227D-4DAF-A2B8-267340982B78")> _
Public Interface INSBrokerage

    ' Function to retrieve the list of enabled brokers
    Function BrokerList(ByRef asBrokers() As String) As Integer

    'Function to set the default broker  and accountname
    Function SetDefaultBroker(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

    ' Function to retrieve the path of the OTPortF.mdb database
    Function BrokerageDBPath() As String

    '  Function to query connection status to a broker
    Function Connected(ByVal sBroker As String) As Boolean

    ' Function to close a trade plan for a given broker, account, and symbol
    ' Also closes out the backtest tradeplan
    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Like CloseTradePlan, this returns a Boolean and passes message text back through ByRef
    ''' sError, so callers need a variable to receive it.
    ''' </summary>
    Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' This takes no broker or account at all, unlike CloseAllTradePlansInAccount.
    ''' </summary>
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    ' Function to create a new trade plan on a given broker and account for a given symbol/country
    Function CreateTradePlan(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    ''' <summary>
    ''' This differs from CreateTradePlan only in lacking fQuantity. Neither create call takes
    ''' an exchange or symbol type, although the lookup functions key on all four symbol parts.
    ''' </summary>
    Function CreateTradePlanEx(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByRef sError As String) As Boolean

    '  Function to Return the account object for a given broker and account Name

    Function Account(ByVal sBroker As String, ByVal sAccountName As String) As IAccount

    ' Function to Add a new account given the account name and parameters
    Function AddAccount(ByVal sBroker As String, ByVal sAccountName As String, _
         ByVal sAccountNumber As String, ByVal dCash As Double, ByRef tCommissions As ICommissions, _
                        ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean

    '  Function to Purge/Delete an account given the account name
    Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

    '  Function to Reset  an account given the account name
    Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

    '  Function to Return the Open orders Array for a given broker/AccountName  living within the trade plan for that account for a given symbol
    Function OpenOrders(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOpenOrders() As IOrder) As Integer

    '  Function to Return the OpenPosition object for a given broker/AccountName  living within the trade plan for that account for a given symbol
    Function OpenPosition(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager

    '  Function to Return the Trade Plan state for a given broker/AccountName  living within the trade plan for that account for a given symbol
    Function ActiveTradeplan(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' This fills four ByRef arrays, one per symbol key part (symbol, country, exchange, type),
    ''' and returns a count. That is the same key OpenPosition and ActiveTradeplan take.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ' return all named accounts in the brokerage DB even if they are not active 
    Function AccountNames(ByVal sBroker As String, ByRef asAccountNames() As String) As Integer

    '  Function to Return the list of Symbols with open Positions for  a broker/AccountName 
    Function OpenPositionSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    '  Function to Return the list of Symbols with open Orders for  a broker/AccountName 
    Function OpenOrderSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    '  Function to Return the Number of Trade Plans for  a broker/AccountName 
    Function NumActiveTradeplans(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    '  Function to Return the Number of Open Positions for  a broker/AccountName 
    Function NumOpenPositions(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    '  Function to Return the Number of Open Orders for  a broker/AccountName 
    Function NumOpenOrders(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    '  Function to Return the Number of Positions Long for  a broker/AccountName 
    Function NumPositionsLong(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    '  Function to Return the Number of Active Orders for  a broker/AccountName 
    Function NumPositionsActive(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    '  Function to Return the Number of Pending Orders for  a broker/AccountName 
    Function NumPositionsPending(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    ' Function to Return the default OTTrader accountName
    Function DefaultAccount(ByVal sBroker As String) As String

    ' Function to Return the default OTTrader route
    Function DefaultRoute(ByVal sBroker As String) As String

    ' Sub to show the list of positions for a given broker
    Sub ShowPositions(ByVal sBroker As String)

    '  Function to Return the Trade Plan state for a given broker/AccountName  living within the trade plan for that account for a given symbol
    Function TradeplanState(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlan.TypeTradePlanState

    ' return the current broker 
    ReadOnly Property CurrentBroker() As String


End Interface
