Option Explicit On 
Option Strict On

Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' INSBrokerage is meant to be used to get information about brokerages,
''' positions, accounts, orders, etc. It is not meant to be used to execute trades (see IBrokerClient)
''' </summary>
<Guid("E9A14F40-CA1E-4792-A0C6-F278E7EA87E1")> Public Interface INSBrokerage

#Region " Brokerage Information "

    ''' <summary>
    ''' Returns the full path to the brokerage database
    ''' </summary>
    ''' <remarks>This is the path of the database that OTBase uses to store all brokerage information.</remarks>
    Function BrokerageDBPath() As String
    ''' <summary>
    ''' Returns the permanent broker name of the current broker during execution of trades
    ''' (Note that although many other brokers can be active, order updates will be routed to this broker.)
    ''' </summary>
    ReadOnly Property CurrentBroker() As String
    ''' <summary>
    ''' Sets the given broker to the default during execution of trades AND for communicating with Trade360. All important things will be stored under this brokerage.
    ''' (Note that account rules will determine order execution activity at a brokerage level)
    ''' </summary>
    ''' <remarks>This broker will be used if OTBase needs trading information from Trade360</remarks>
    Function SetDefaultBroker(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Returns the names of all the brokers OTBase sees.
    ''' </summary>
    ''' <param name="asBrokers">Array by reference with names of brokers.</param>
    Function BrokerList(ByRef asBrokers() As String) As Integer
    ''' <summary>
    ''' Returns the name of the Default Account
    ''' (an exception will be fired if account is not found)
    ''' </summary>
    Function DefaultAccount(ByVal sBroker As String) As String
    ''' <summary>
    ''' Returns the name of the Default Route
    ''' (an exception will be fired if route is not found)
    ''' </summary>
    Function DefaultRoute(ByVal sBroker As String) As String
    ''' <summary>
    ''' Used to see if the given broker name is currently connected to the account provider (and ready to take new orders)
    ''' </summary>
    Function Connected(ByVal sBroker As String) As Boolean

#End Region

#Region " Position and Account Information "

    ''' <summary>
    ''' Returns all the account names that belong to the selected broker
    ''' </summary>
    Function AccountNames(ByVal sBroker As String, ByRef asAccountNames() As String) As Integer
    ''' <summary>
    ''' Returns the open position of the given symbol in the given account
    ''' </summary>
    Function OpenPosition(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    ''' <summary>
    ''' Returns the "intial" Tradeplan associated with the current position
    ''' <remarks>Tradeplan only changes when it is inititated, not when it executes trades thereafter.</remarks>
    ''' </summary>
    Function ActiveTradeplan(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan
    ''' <summary>
    ''' Puts the complete list of every symbol that has an active tradeplan in the given account name
    ''' </summary>
    Function ActiveTradeplanSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    ''' <summary>
    ''' Puts the complete list of every symbol that has an open position in the given account name
    ''' </summary>
    Function OpenPositionSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' Takes only a broker, with no account or symbol filter.
    ''' </summary>
    Sub ShowPositions(ByVal sBroker As String)
    ''' <summary>
    ''' Returns the state by value, whereas IFulcrumManager.FulcrumState fills a ByRef
    ''' TypeTradePlanState. Periodicity and compression are part of the key here but not in
    ''' ActiveTradeplan.
    ''' </summary>
    Function TradeplanState(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As ITradePlan.TypeTradePlanState
#End Region

#Region " Legacy Code "

    ''' <summary>
    ''' If adding an actual position, please use the CreateTradePlan Function. If adding an expected position (that is, seeimg the position ahead of time and building a tradeplan for it), use AddPositionEx.
    ''' </summary>
    ''' <remarks>Function</remarks>
    Function CreateTradePlanEx(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Takes no broker or account, unlike CreateTradePlan. The symbol key here includes exchange
    ''' and symbol type, whereas creation takes only symbol and country. Error text comes back
    ''' through the ByRef sError, separate from the Boolean result.
    ''' </summary>
    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Scoped by account name only, with no broker argument, so an account name shared by two
    ''' brokers is not told apart here.
    ''' </summary>
    Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Has no broker, account or symbol filter; every tradeplan is in scope.
    ''' </summary>
    Function CloseAllTradePlans(ByRef sError As String) As Boolean
    ''' <summary>
    ''' Creates a tradeplan for a symbol using the given template
    ''' </summary>
    Function CreateTradePlan(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean


#End Region

#Region " CRUD Account Functions "

    ''' <summary>
    ''' Returns an account object that is configured according to given parameters.
    ''' </summary>
    Function Account(ByVal sBroker As String, ByVal sAccountName As String) As IAccount
    ''' <summary>
    ''' Creates a new account according to the parameters given. 
    ''' </summary>
    Function AddAccount(ByVal sBroker As String, ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef tCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Deletes the account with the given name
    ''' </summary>
    Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
    ''' <summary>
    ''' Resets the account with the given account name back to its original state
    ''' </summary>
    Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

#End Region

#Region " Position and Order Counters "

    ''' <summary>
    ''' Populates the referenced array with open orders.
    ''' </summary>
    ''' <returns>The number of open orders.</returns>
    Function OpenOrders(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOpenOrders() As SyveVan.IOrder) As Integer

    ''' <summary>
    ''' Puts the complete list of every symbol that has an open order in the given account name
    ''' </summary>
    Function OpenOrderSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' The count of the number of active tradeplans in the given account
    ''' </summary>
    Function NumActiveTradeplans(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' The count of the number of open positions in the given account
    ''' </summary>
    ''' <remarks>A flat position still counts as an open position in this case</remarks>
    Function NumOpenPositions(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' The count of the number of orders in the given account
    ''' </summary>
    ''' <remarks>Pending, active, filled, cancelled, etc all regard as open orders</remarks>
    Function NumOpenOrders(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' A count of how many long positions (compare to NumPositionsTotal)
    ''' </summary>
    Function NumPositionsLong(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' A count of how many postions are active (compare to NumPositionsTotal)
    ''' </summary>
    Function NumPositionsActive(ByVal sBroker As String, ByVal sAccountName As String) As Integer

    ''' <summary>
    ''' A count of how many postions are pending (compare to NumPositionsTotal)
    ''' </summary>
    Function NumPositionsPending(ByVal sBroker As String, ByVal sAccountName As String) As Integer

#End Region

End Interface
