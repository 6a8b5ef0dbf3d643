' Defines the brokerage front end: it lists brokers and accounts, sets a default broker, creates
' and closes trade plans, manages accounts, and reports open orders, positions and trade-plan
' state for a symbol given by symbol, country, exchange and type. Many mutating calls return a
' Boolean and hand an error message back through ByRef sError, so a caller checks the result and
' reads sError on failure. Listing calls fill ByRef arrays and return an Integer, and the Num
' calls return counts per broker and account.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("5A6B5D99-61F5-4903-9062-D0E3147C2A6F")> _
Public Interface INSBrokerage
	''' <summary>
	''' The names come back through the ByRef array, with the Integer result returned alongside it.
	''' </summary>
	Function BrokerList(ByRef asBrokers() As String) As Integer
	Function SetDefaultBroker(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
	Function BrokerageDBPath() As String
	Function Connected(ByVal sBroker As String) As Boolean
	Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
	Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
	Function CloseAllTradePlans(ByRef sError As String) As Boolean
	''' <summary>
	''' Trade-plan creation names the symbol only by symbol and country, with no exchange or symbol
	''' type, unlike the query calls below.
	''' </summary>
	Function CreateTradePlan(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
	''' <summary>
	''' Takes the same arguments as CreateTradePlan except fQuantity.
	''' </summary>
	Function CreateTradePlanEx(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByRef sError As String) As Boolean
	Function Account(ByVal sBroker As String, ByVal sAccountName As String) As VTBase90.IAccount
	''' <summary>
	''' tCommissions is ByRef, so the implementation can alter the caller's commissions object;
	''' bDefaultAccount is passed alongside dCash and dMargin.
	''' </summary>
	Function AddAccount(ByVal sBroker As String, ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef tCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
	Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
	Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
	Function OpenOrders(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOpenOrders() As IOrder) As Integer
	Function OpenPosition(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
	Function ActiveTradeplan(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
	''' <summary>
	''' The four ByRef arrays return symbol, country, exchange and symbol type side by side, the
	''' same four-array shape OpenPositionSymbols and OpenOrderSymbols use.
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
	''' Unlike the other symbol queries, this one also takes periodicity and compression, and
	''' returns the state structure directly rather than through a ByRef.
	''' </summary>
	Function TradeplanState(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlan.TypeTradePlanState
	ReadOnly Property CurrentBroker() As String
End Interface
