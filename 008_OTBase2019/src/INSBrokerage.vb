' Provides broker and account operations keyed by broker name and account name. Callers list
' brokers and accounts, create and close trade plans, add, delete and reset accounts, and query
' open orders, positions and trade plans as objects, as parallel symbol arrays or as counts. Calls
' that change state return a Boolean and pass text back through a ByRef sError. List calls fill
' ByRef arrays and return an Integer.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("DC123099-FEC6-44F9-BC86-8E364600635D")> _
Public Interface INSBrokerage

    Function BrokerList(ByRef asBrokers() As String) As Integer
    ''' <summary>
    ''' sError is ByRef so an implementation can write a message into the caller's own variable;
    ''' every state-changing Boolean function below follows the same pattern.
    ''' </summary>
    Function SetDefaultBroker(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function BrokerageDBPath() As String
    Function Connected(ByVal sBroker As String) As Boolean
    ''' <summary>
    ''' Unlike CreateTradePlan, closing takes no broker or account, so a plan is addressed only by
    ''' symbol, country, exchange and type.
    ''' </summary>
    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    Function CreateTradePlan(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Same arguments as CreateTradePlan without fQuantity, so the caller does not supply a
    ''' quantity here.
    ''' </summary>
    Function CreateTradePlanEx(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByRef sError As String) As Boolean

    Function Account(ByVal sBroker As String, ByVal sAccountName As String) As IAccount
    ''' <summary>
    ''' tCommissions is ByRef, so the implementation may replace the caller's ICommissions
    ''' reference.
    ''' </summary>
    Function AddAccount(ByVal sBroker As String, ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef tCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
    Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
	''' <summary>
	''' Orders come back through the ByRef aoOpenOrders array, which the callee can reallocate, with
	''' an Integer result returned beside it.
	''' </summary>
	Function OpenOrders(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOpenOrders() As IOrder) As Integer
	Function OpenPosition(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
	Function ActiveTradeplan(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan

    ''' <summary>
    ''' The four ByRef arrays are parallel: entry i of asSymbols, asCountries, asExchanges and
    ''' anSymbolTypes together form the same four-part key that the single-symbol calls take.
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function AccountNames(ByVal sBroker As String, ByRef asAccountNames() As String) As Integer
    Function OpenPositionSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Function OpenOrderSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    ''' <summary>
    ''' These counts need only broker and account and have no array outputs.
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
    ''' Unlike the other trade plan queries, it is also keyed by periodicity and compression, and it
    ''' returns the nested ITradePlan.TypeTradePlanState type.
    ''' </summary>
    Function TradeplanState(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlan.TypeTradePlanState

    ReadOnly Property CurrentBroker() As String
End Interface
