' Facade over broker accounts keyed by broker name and account name. Accounts are added, reset or
' deleted, trade plans are created or closed, and orders, positions and trade plans are queried
' per symbol, identified by symbol, country, exchange and type. Calls that change state return a
' Boolean and report failure text through a ByRef sError string. Listing calls fill ByRef arrays
' and return a count, and the symbol listings fill parallel arrays meant to be read at the same
' index.
Imports System.Runtime.InteropServices
<Guid("2FDA9F82-1DC9-4F7E-9E4D-E3E6C5C49BA4")> _
Public Interface INSBrokerage

    '0 = Error, 0 > Num of clients
    Function BrokerList(ByRef asBrokers() As String) As Integer

    'Set the default broker
    Function SetDefaultBroker(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

    Function BrokerageDBPath() As String

    ''' <summary>
    ''' Takes a broker name, so connection status is asked per broker.
    ''' </summary>
    Function Connected(ByVal sBroker As String) As Boolean

    ''' <summary>
    ''' Identifies the plan by symbol identity alone, with no broker or account argument, unlike
    ''' CloseAllTradePlansInAccount.
    ''' </summary>
    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean

    Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    ''' <summary>
    ''' This is the widest close, with no broker or account filter; the Boolean result and sError
    ''' report failure.
    ''' </summary>
    Function CloseAllTradePlans(ByRef sError As String) As Boolean

    'if no template is to be used, send blank string
    Function CreateTradePlan(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean

    'Create a trade plan with default profile and strategy
    Function CreateTradePlanEx(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                ByVal nOrderAction As IOrder.enuOrderAction, ByRef sError As String) As Boolean

    'Returns Account
    Function Account(ByVal sBroker As String, ByVal sAccountName As String) As IAccount

    ''' <summary>
    ''' Commissions are passed ByRef, so the callee may replace the caller's ICommissions reference;
    ''' cash and margin are Double amounts.
    ''' </summary>
    Function AddAccount(ByVal sBroker As String, ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef tCommissions As ICommissions, _
                        ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean

    Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

    'Reset an account
    Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

    'Returns Number of open orders if successful
    Function OpenOrders(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                            ByRef aoOpenOrders() As IOrder) As Integer

    ''' <summary>
    ''' Returns the IPositionManager for one account and one fully identified symbol.
    ''' </summary>
    Function OpenPosition(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager

    ''' <summary>
    ''' Uses the same key as OpenPosition but returns the symbol's active ITradePlan.
    ''' </summary>
    Function ActiveTradeplan(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan

    'Returns the number of symbols that have trade plans. 0 = none
    Function ActiveTradeplanSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, _
                                    ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    'Returns the number of account names associated with a given broker. 0 = none
    Function AccountNames(ByVal sBroker As String, ByRef asAccountNames() As String) As Integer

    'Returns the number of open positions for a given account. 0 = none
    Function OpenPositionSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, _
                                ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    'Returns the number of open orders for a given account. 0 = none
    Function OpenOrderSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, _
                                ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' These counters take only a broker and an account, with no symbol argument.
    ''' </summary>
    Function NumActiveTradeplans(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumOpenPositions(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumOpenOrders(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsLong(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsActive(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsPending(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    Function DefaultAccount(ByVal sBroker As String) As String

    ''' <summary>
    ''' Like the default account, the route is looked up per broker name.
    ''' </summary>
    Function DefaultRoute(ByVal sBroker As String) As String

    Sub ShowPositions(ByVal sBroker As String)


	''' <summary>
	''' Unlike ActiveTradeplan, this also takes periodicity and compression and returns the state as
	''' a TypeTradePlanState value rather than a plan object.
	''' </summary>
	Function TradeplanState(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                            ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlan.TypeTradePlanState

    ReadOnly Property CurrentBroker() As String

End Interface
