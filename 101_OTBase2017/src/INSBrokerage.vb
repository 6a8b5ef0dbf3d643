Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' Most members take sBroker and sAccountName, and the notes give an empty string the meaning of
''' the current broker or current account. A misspelt name is therefore not the same as an empty
''' one, and it reaches a different account or none. Failures come back as a False result with the
''' reason in the ByRef sError, which the notes describe as empty on success, so test the result
''' first and read sError second. AddAccount and DeleteAccount also expect the caller to reset its
''' error state before the call. Members that fill ByRef arrays, such as BrokerList, AccountNames
''' and the Symbols lookups, return an Integer alongside them, and the callee may hand back new
''' arrays, so take both after the call. Cash and margin travel as Double and quantities as Single.
''' CreateTradePlan treats a zero quantity as the default quantity, while CreateTradePlanEx takes no
''' quantity at all.
''' </summary>
<Guid("1F744C61-C97B-4037-AE66-A9D3581BF706")> Public Interface INSBrokerage
    ''' <summary>Creates a list into a string array of the brokers available on the market. The call back broker is the current one that copies its list to the array by reference.</summary>
    ''' <returns>Returns the number of positions in the resulting string array.</returns>
    Function BrokerList(ByRef asBrokers() As String) As Integer

    ''' <summary>Even though a client can be connected to any broker and trade with any account name on any brokerage, we must set which one we trade with using the ILabControl interface.</summary>
    ''' <param name="sBroker">name of the broker to set as current broker.</param>
    ''' <param name="sAccountName">default account name for that specific brokerage if any. Set to empty string for no default account.</param>
    ''' <param name="sError">gives an error message if failed to set sBroker.</param>
    ''' <returns>False to indicate an error.</returns>
    Function SetDefaultBroker(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean
	

    ''' <summary>This method gets the actual path of the InsideBroker database object.</summary>
    ''' <returns>Returns the path of InsideBroker.db object.</returns>
    Function BrokerageDBPath() As String

    ''' <summary>Indicates whether the current client is online or not on the brokerage given by sBroker</summary>
    ''' <param name="sBroker">Broker name used to find online status. Set to "" for current brokerage.</param>
    ''' <returns>True if client is online vs. false if offline or disconnected.</returns>
    Function Connected(ByVal sBroker As String) As Boolean

    ''' Removes a trade plan out of the list if sError is empty string.
    ''' <param name="sSymbol">Name of the symbol on which that trade plan is pegged.</param>
    ''' <param name="sCountry">Country code of the symbol on which that trade plan is pegged.</param>
    ''' <param name="sExchange">Exchange code of the symbol on which that trade plan is pegged.</param>
    ''' <param name="nSymbolType">Symbol's Type of the symbol on which that trade plan is pegged.</param>
    ''' <param name="sError">if False and sError is not empty, it contains the error message. Returns empty string if trade plan is closed.</param>
    ''' <remarks>Two strategies trading with two different accounts on the same symbol is achieved by two different brokers. 
    ''' All responses to the IB queries return an result but the basic objects sent to API are per symbol. We made a call back result specifically for the symbol.
    ''' We can not split the same symbol between two brokers either regardless if the trade of the same symbol uses two accounts 
    ''' because internally, we trade by splitted IOrder.QuotactiveAllocation objects. The order window takes care of calling one broker
    ''' with a market sell order and calling the second call back broker with a market buy order.</remarks>
    Function CloseTradePlan(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sError As String) As Boolean

    ''' <summary>Empties all lists NSPControler.BrokerList objects. It closes all trade plans registered in all accounts.</summary>
    ''' <param name="sAccountName">Name of the account to close all trade plans.</param>
    ''' <param name="sError">sError is empty if billing is done. Contains error message if False otherwise.</param>
    ''' <remarks>This code gets called once for each open order even if two orders are pending from the same symbol or one open position and one open order.</remarks>
    Function CloseAllTradePlansInAccount(ByVal sAccountName As String, ByRef sError As String) As Boolean

    ''' <summary>Empties all lists NSPControler.BrokerList objects. It closes all trade plans on all in existence in all accounts on all in existence brokerages.</summary>
    ''' <param name="sError">sError is empty if billing is done. Contains error message if False otherwise.</param>
    ''' <remarks>COM interfaces never send a very specific message to each of the OTBase and client</remarks>
    Function CloseAllTradePlans(ByRef sError As String) As Boolean

    ''' <summary>Creates a trade plan by name and adds it to oTrade object. Set a symbol with a quantity and order action.</summary>
    ''' <param name="sBroker">Broker of account name.</param>
    ''' <param name="sTemplate">Name of trade plan template to instantiate trade plan.</param>
    ''' <param name="sAccountName">Account name to add the trade plan to. Trade plan object is a clone and retains its own account name. If the account name is not in list, an error is returned.</param>
    ''' <param name="sSymbol">Name of symbol.</param>
    ''' <param name="sCountry">Country code of symbol.</param>
    ''' <param name="nOrderAction">Trade order action.</param>
    ''' <param name="fQuantity">If value is zero the defulat trade quantity will be used.</param>
    ''' <returns>False if an error occured</returns>
    ''' <remarks>For this to work correctly, make the tradeplan template field "Quantity" ReadOnly property globally TRUE. This is taken cared of internally.</remarks>
    Function CreateTradePlan(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByVal fQuantity As Single, ByRef sError As String) As Boolean
	
	''' <summary>Creates a trade plan by name and adds it to oTrade object. Set a symbol with a quantity and order action.</summary>
	''' <param name="sBroker">Broker of account name.</param>
	''' <param name="sTemplate">Name of trade plan template to instantiate trade plan.</param>
	''' <param name="sAccountName">Account name to add the trade plan to. Trade plan object is a clone and retains its own account name. If the account name is not in list, an error is returned.</param>
	''' <param name="sSymbol">Name of symbol.</param>
	''' <param name="sCountry">Country code of symbol.</param>
	''' <param name="nOrderAction">Trade order action.</param>
	''' <returns>False if an error occured</returns>
	''' <remarks>For this to work correctly, make the tradeplan template field "Quantity" ReadOnly property globally TRUE. This is taken cared of internally.</remarks>
	Function CreateTradePlanEx(ByVal sBroker As String, ByVal sTemplate As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal nOrderAction As IOrder.enuOrderAction, ByRef sError As String) As Boolean

    ''' <summary>Retrieves the pointer of the object oBkhl with the account name given by sAccountName.</summary>
    ''' <param name="sBroker">Broker name to which the account belong to. "" indicates the current call back broker.</param>
    ''' <param name="sAccountName">Name of the account to retrieve</param>
    ''' <returns>Returns pointer of the object oBkhld or Nothing. If sAccountName="", the current account is returned.</returns>
    Function Account(ByVal sBroker As String, ByVal sAccountName As String) As IAccount

    ''' Creates a basic account record (Billable) that IB may buy (for commission); the abstract object
    '''   is destroyed and recreated when a disconnect or reconnect occurs but real data is lost.
    '''   Therefore, we need to save if both on the local computer disc (via NSPControler.BrokerDB
    '''   object data table OTTBAccounts) and we must also backup on regular intervals to the IB disc
    '''   shared object that lives no matter what occurs to the client's disconnection or startup.
    ''' Adds an account to the brokerage; Returns TRUE if added successfully and False
    '''  in case the account name already exist in the list (not added) or if an error occured 
    '''  when creating the new record in the NSPControler.BrokerDB.
    '''  The caller of the method must set anError.Init() before calling this method if automatic reset of the error object is required.
    Function AddAccount(ByVal sBroker As String, ByVal sAccountName As String, ByVal sAccountNumber As String, ByVal dCash As Double, ByRef tCommissions As ICommissions, ByVal dMargin As Double, ByVal bDefaultAccount As Boolean, ByRef sError As String) As Boolean

    ''' Deletes an account from the brokerage; Returns TRUE if deleted successfully and
    '''  False in case the account name was not found in the list (not added) or if an error
    '''  occured when deleting the record in the NSPControler.BrokerDB when not found.
    '''  The caller of the method must set anError.Init() before calling this method if automatic reset of the error object is required.
    Function DeleteAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

    ''' Resets inputed account to their default values including cash, first added trade plan, 
    '''   set their order based on compression rules (how many orders could be executed within 
    '''   a trade), keeping cash balance proportianal in each account, executing trade plans 
    '''   within a period(if more than one, then executed in the order of their risk level, lowest first)
    '''   How the orders/tradeplans were added?
    '''   Since their would not be any instances created for the default values of a trade plan except 
    '''   forits cash amoun, the order of addition of their orders by their trade plan does not matter.
    ''' Resets the account back to the configuration if back to factory settings
    '''   is checked.
    Function ResetAccount(ByVal sBroker As String, ByVal sAccountName As String, ByRef sError As String) As Boolean

    ''' Function to get the list of all open orders, the account should be returned if empty string then default account information will return otherwise the desired account information will be extracted and returns the enuTypeTradePlanState for the TradePlan.
    ''' Get an array of all open orders
    Function OpenOrders(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef aoOpenOrders() As IOrder) As Integer

    ''' Returns the sAccountName if found or default account name if empty string given.
    ''' Searches for a position by sSymbol and sAccountName
    Function OpenPosition(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager

    ''' <summary>Returns a trade plan of the known symbolization (sets the active symbol within the object with sSymbol, sCountry, sExchange, nSymbolType) from the requested accout name.</summary>
    ''' <param name="sBroker">name of the broker to extract the account. "" forces the current broker for convinience.</param>
    ''' <param name="sAccountName">name of the account with the trade plan to return if it exists or nothing otherwise (you can check for Is Nothing condition). Set sAccountName to empty string "" to force the current account. Set the current account using Application.BrokerAdmin.SetDefaultAccount() method.</param>
    ''' <param name="sSymbol">if empty string "", generates an error and returns Nothing.</param>
    ''' <param name="sCountry">Country code of symbol.</param>
    ''' <param name="sExchange">Exchange name of symbol.</param>
    ''' <param name="nSymbolType">Type of symbol of symbol.</param>
    ''' <returns>Returns the active trade plan or nothing if non-existent or account name not in list.</returns>
    ''' <remarks>Always runs in a COM-typed (Visual Basic, C#, Excel COM, Word COM, etc.) or non-COM-typed language (VB COM, C++ COM Lite, C++ COM Gold). 
    ''' Multiple references can be maid to the active object borrowed based on symbolization contract linking symbolization house. 
    ''' If COM, pass back to VBA (VB6, Excel's VBA or VB COM) a reference to the pointer. If non-COM, keep reference pass back to the root pointer.</remarks>
    Function ActiveTradeplan(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As ITradePlan

    ''' Retrieves the symbolization of the active trade plan based on sAccountName as reference if only one trade plan exists in the account that we are searching for. If sAccountName is an empty string, it seeks for the current account name.
    Function ActiveTradeplanSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' retrieves the account names of the current broker defined with the SetDefaultBroker method.
    Function AccountNames(ByVal sBroker As String, ByRef asAccountNames() As String) As Integer


    ''' retrieves symbol information by account names. If sAccountName is empty, then retrieves the information for all accounts.
    Function OpenPositionSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    ''' <summary>
    ''' Like OpenPositionSymbols, this returns each symbol as four ByRef arrays. The same index
    ''' across them describes one symbol, so sort or filter the four arrays together.
    ''' </summary>
    Function OpenOrderSymbols(ByVal sBroker As String, ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer


    ''' Retrieves the number of active orders by account name. Setting sAccountName to empty string ("") forces the current account name.
    Function NumActiveTradeplans(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' These counters follow the same empty-name rules: an empty sAccountName selects the current
    ''' account and an empty sBroker the current broker.
    ''' </summary>
    Function NumOpenPositions(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumOpenOrders(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsLong(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsActive(ByVal sBroker As String, ByVal sAccountName As String) As Integer
    Function NumPositionsPending(ByVal sBroker As String, ByVal sAccountName As String) As Integer


    ''' <summary>retrieves name of the default account of the broker(sBroker), used when current account is not loaded yet or finished loading with missing populated symbolizations and after resetting the current account.</summary>
    ''' <param name="sBroker">Broker name for which to retrieve the default account name.</param>
    ''' <returns>Returns default account name for the brokerage at sBroker. If sBroker is empty string then we default to current broker.</returns>
    Function DefaultAccount(ByVal sBroker As String) As String


    ''' Retrieves the default route
    Function DefaultRoute(ByVal sBroker As String) As String


    ''' Shows every single open position.
    ''' <param name="sBroker">broker name for which to show all positions.</param>
    Sub ShowPositions(ByVal sBroker As String)

    ''' Return the state of the tradeplan for the currently active account.
    Function TradeplanState(ByVal sBroker As String, ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, nPeriodicity As enuPeriodicity, nCompression As Short) As ITradePlan.TypeTradePlanState

    ''' Retrieve the current broker
    ReadOnly Property CurrentBroker() As String
End Interface
