' Front end to the brokerage layer: brokers, the accounts under each broker, trade plans, open
' orders and open positions. Most actions return a Boolean and report failure text through a ByRef
' sError string, so callers must check both. Queries address an account by broker and account
' name, and an instrument by the four-part key of symbol, country, exchange and symbol type. The
' Num* functions return plain Integers for one broker and account. The *Symbols functions return
' an Integer and fill four ByRef arrays, one for each part of that key. The GUID pins the
' interface for COM callers, so members must not be reordered or re-signed.
Imports System.Runtime.InteropServices

''--------------------------------------------------------------------------------------------------
'' BROKERAGE CLASS
''--------------------------------------------------------------------------------------------------
<Guid("E5E47125-819D-4032-9C03-1A40CDC5961F")> _
Public Interface INSBrokerage

#Region "Properties & Methods"

	''--------------------------------------------------------------------------------------------------
	'' A LIST OF BROKERS
	''--------------------------------------------------------------------------------------------------
	Function BrokerList(ByRef asBrokers() As String) As Integer

	''--------------------------------------------------------------------------------------------------
	'' CHANGE DEFAULT/CURRENT BROKER
	''--------------------------------------------------------------------------------------------------
	Function SetDefaultBroker(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

	''' <summary>
	''' Returns only a path string; callers get no broker or account context with it.
	''' </summary>
	Function BrokerageDBPath() As String

	''--------------------------------------------------------------------------------------------------
	'' IS CONNECTED
	''--------------------------------------------------------------------------------------------------
	Function Connected(ByVal sBroker As String) As Boolean

  ''--------------------------------------------------------------------------------------------------
  '' CLOSES TRADEPLAN
  ''--------------------------------------------------------------------------------------------------
  Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean

  ''--------------------------------------------------------------------------------------------------
  '' CLOSES ALL TRADEPLANS IN AN ACCOUNT
  ''--------------------------------------------------------------------------------------------------
  Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

  ''--------------------------------------------------------------------------------------------------
  '' CLOSES ALL TRADEPLANS ON EVERY ACCOUNT
  ''--------------------------------------------------------------------------------------------------
  Function CloseAllTradePlans(ByRef sError As String) As Boolean

	''--------------------------------------------------------------------------------------------------
	'' CREATES A NEW TRADE PLAN
	''--------------------------------------------------------------------------------------------------
	Function CreateTradePlan(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
	''' <summary>
	''' Same parameters as CreateTradePlan except that fQuantity is absent, so any quantity for the
	''' plan is not supplied by the caller through this call.
	''' </summary>
	Function CreateTradePlanEx(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByRef sError As String) As Boolean

	''--------------------------------------------------------------------------------------------------
	'' GETS ACCOUNT
	''--------------------------------------------------------------------------------------------------
	Function Account(ByVal sBroker As String, ByVal sAccountName As String) As IAccount

	''' <summary>
	''' Creates an account under a broker with a starting cash amount, a commissions object and a
	''' margin value. bDefaultAccount lets the new account be flagged as default in the same call.
	''' tCommissions is passed ByRef, so the implementation may replace the caller's ICommissions
	''' reference. A False result comes with error text in sError.
	''' </summary>
	Function AddAccount(ByVal sBroker As String, ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef tCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
	''' <summary>
	''' Addressed only by broker and account name, like ResetAccount. The Boolean-plus-sError
	''' pattern applies here too.
	''' </summary>
	Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

	''--------------------------------------------------------------------------------------------------
	'' RESET AN ACCOUNT TO ITS INITIAL STATE
	''--------------------------------------------------------------------------------------------------
	Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

	''--------------------------------------------------------------------------------------------------
	'' RETURNS THE OPEN ORDERS
	'' TRADEPLAN ORDERS ARE NOT INCLUDED
	''--------------------------------------------------------------------------------------------------
	Function OpenOrders(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOpenOrders() As IOrder) As Integer

	''--------------------------------------------------------------------------------------------------
	'' GETS THE OPEN POSITION
	''--------------------------------------------------------------------------------------------------
	Function OpenPosition(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager

	''--------------------------------------------------------------------------------------------------
	'' GETS THE ACTIVE TRADEPLAN
	''--------------------------------------------------------------------------------------------------
	Function ActiveTradeplan(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan

	''--------------------------------------------------------------------------------------------------
	'' NO OF ACTIVE TRADEPLANS
	''--------------------------------------------------------------------------------------------------
	Function ActiveTradeplanSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

  ''--------------------------------------------------------------------------------------------------
  '' NO OF IN ACCOUNT NAMES
  ''--------------------------------------------------------------------------------------------------
  Function AccountNames(ByVal sBroker As String, ByRef asAccountNames() As String) As Integer

	''--------------------------------------------------------------------------------------------------
	'' NO OF OPEN POSITIONS
	''--------------------------------------------------------------------------------------------------
	Function OpenPositionSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

  ''--------------------------------------------------------------------------------------------------
  '' NO OF OPEN ORDERS
  ''--------------------------------------------------------------------------------------------------
  Function OpenOrderSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

  ''--------------------------------------------------------------------------------------------------
	'' NO OF ACTIVE TRADEPLANS
	''--------------------------------------------------------------------------------------------------
	Function NumActiveTradeplans(ByVal sBroker As String, ByVal sAccountName As String) As Integer

	''--------------------------------------------------------------------------------------------------
	'' NO OF OPEN POSITIONS
	''--------------------------------------------------------------------------------------------------
	Function NumOpenPositions(ByVal sBroker As String, ByVal sAccountName As String) As Integer

  ''--------------------------------------------------------------------------------------------------
  '' NO OF OPEN ORDERS
  ''--------------------------------------------------------------------------------------------------
  Function NumOpenOrders(ByVal sBroker As String, ByVal sAccountName As String) As Integer

	''--------------------------------------------------------------------------------------------------
	'' N. OF OPEN POSITIONS LONG
	''--------------------------------------------------------------------------------------------------
	Function NumPositionsLong(ByVal sBroker As String, ByVal sAccountName As String) As Integer

	''--------------------------------------------------------------------------------------------------
	'' N. OF OPEN POSITIONS ACTIVE
	''--------------------------------------------------------------------------------------------------
	Function NumPositionsActive(ByVal sBroker As String, ByVal sAccountName As String) As Integer

	''--------------------------------------------------------------------------------------------------
	'' N. OF OPEN POSITIONS PENDING
	''--------------------------------------------------------------------------------------------------
	Function NumPositionsPending(ByVal sBroker As String, ByVal sAccountName As String) As Integer

	''--------------------------------------------------------------------------------------------------
	'' RETURNS NAME OF DEFAULT ACCOUNT
	''--------------------------------------------------------------------------------------------------
	Function DefaultAccount(ByVal sBroker As String) As String

	''' <summary>
	''' Looked up per broker only, like DefaultAccount, and returned as a string with no account
	''' argument.
	''' </summary>
	Function DefaultRoute(ByVal sBroker As String) As String

	''' <summary>
	''' A Sub with only a broker argument, so it returns nothing to the caller.
	''' </summary>
	Sub ShowPositions(ByVal sBroker As String)

	''' <summary>
	''' Unlike ActiveTradeplan, this call also takes periodicity and compression, so the same
	''' instrument can be asked about per timeframe. The result is the ITradePlan.TypeTradePlanState
	''' type nested in ITradePlan rather than an ITradePlan object.
	''' </summary>
	Function TradeplanState(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlan.TypeTradePlanState

	''' <summary>
	''' Read-only. The broker choice is changed through SetDefaultBroker, which also takes an
	''' account name and reports errors through sError.
	''' </summary>
	ReadOnly Property CurrentBroker() As String

#End Region

End Interface
