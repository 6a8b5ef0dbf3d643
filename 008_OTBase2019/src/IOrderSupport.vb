Imports System.Runtime.InteropServices

''' <summary>
''' Represents the object for maintaining account level order attributes supported by brokerage
''' </summary>
''' <remarks></remarks>
<Guid("F58CE4CE-7AFD-4F94-B4C4-0137F72259AF")> _
Public Interface IOrderSupport
    ''' <summary>
    ''' Number of supported accounts
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property NumSupportedAccounts() As Integer
    ''' <summary>
    ''' Returns number of supported order types for financial instrument type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer

    ''' <summary>
    ''' Gets or sets broker property; the broker module using the supplied class is reponsible for storing the value of this property.
    ''' </summary>
    ''' <remarks></remarks>
    Property Broker() As String

    ''' <summary>
    ''' Gets or sets default routing information.
    ''' </summary>
    ''' <remarks></remarks>
    Property DefaultRoute() As String

    ''' <summary>
    ''' True if supported orders are simulated; false if live.
    ''' </summary>
    ''' <remarks></remarks>
    Property PaperBased() As Boolean

    ''' <summary>
    ''' Returns True if the account supports limited All-or-None flags (single flag for order generations), False if All_or_None flags for all orders are used in account order definitions.
    ''' </summary>
    ''' <remarks></remarks>
    Property AllorNone() As Boolean

    ''' <summary>
    ''' Maximum leverage allowed on the account.
    ''' </summary>
    ''' <remarks></remarks>
    Property MaxLeverage() As Single

    ''' <summary>
    ''' Adds account to supported accounts.
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <param name="dMargin"></param>
    ''' <param name="dCurrentEquity"></param>
    ''' <param name="dCurrentBuyingPower"></param>
    ''' <param name="dStartingBalance"></param>
    ''' <param name="dAllocated"></param>
    ''' <remarks></remarks>
    Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double)

    ''' <summary>
    ''' Add symbols to the easy to borrow lists.
    ''' </summary>
    ''' <param name="listSymbols"></param>
    ''' <param name="nSymbolType"></param>
    ''' <remarks></remarks>
    Sub AddToEasyToBorrowList(ByVal listSymbols As List(Of String), ByVal nSymbolType As enuSymbolType)

    ''' <summary>
    ''' Removes account from supported accounts.
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <remarks></remarks>
    Sub RemoveAccountSupport(ByVal sAccountName As String)

    ''' <summary>
    ''' Gets name of object using its index.
    ''' </summary>
    ''' <param name="nIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetAccountName(ByVal nIndex As Integer) As String

    ''' <summary>
    ''' Returns a list of account names supported in the object.
    ''' </summary>
    ''' <param name="asAccountNames"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer

    ''' <summary>
    ''' Gets account attributes.
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <param name="dMargin"></param>
    ''' <param name="dCurrentEquity"></param>
    ''' <param name="dCurrentBuyingPower"></param>
    ''' <param name="dStartingBalance"></param>
    ''' <param name="dAllocated"></param>
    ''' <remarks></remarks>
    Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)

    ''' <summary>
    ''' Gets account attributes using index.
    ''' </summary>
    ''' <param name="nIndex"></param>
    ''' <param name="dMargin"></param>
    ''' <param name="dCurrentEquity"></param>
    ''' <param name="dCurrentBuyingPower"></param>
    ''' <param name="dStartingBalance"></param>
    ''' <param name="dAllocated"></param>
    ''' <remarks></remarks>
    Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)

    ''' <summary>
    ''' True if account is supported.
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IsAccountSupported(ByVal sAccountName As String) As Boolean

    ''' <summary>
    ''' True if symbol is in the easy to borrow list
    ''' </summary>
    ''' <param name="sSymbol"></param>
    ''' <param name="nSymbolType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IsEasyToBorrow(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' Adds order type support for particular instrument type by adding order actions.
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <param name="nOrderType"></param>
    ''' <param name="anOrderActions"></param>
    ''' <param name="asOrderRoutes"></param>
    ''' <param name="anOrderTIFs"></param>
    ''' <param name="bAllowTimeTrigger"></param>
    ''' <remarks></remarks>
    Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal anOrderActions() As IOrder.enuOrderAction, ByVal asOrderRoutes() As String, ByVal anOrderTIFs() As IOrder.enuTimeInForce, ByVal bAllowTimeTrigger As Boolean)

    ''' <summary>
    ''' Removes order type definition from the object for a financial instrument type.
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <param name="nOrderType"></param>
    ''' <remarks></remarks>
    Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType)

    ''' <summary>
    ''' Returns True if order type is supported.
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean

    ''' <summary>
    ''' True if order action is supported for financial instrument type and order type.
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <param name="nOrderType"></param>
    ''' <param name="nOrderAction"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction) As Boolean

    ''' <summary>
    ''' True if the order route is supported.
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <param name="nOrderType"></param>
    ''' <param name="sOrderRoute"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal sOrderRoute As String) As Boolean

    ''' <summary>
    ''' True if order TIF is supported (for instrument type and order type).
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <param name="nOrderType"></param>
    ''' <param name="nOrderTIF"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean

    ''' <summary>
    ''' True if time trigger is supported.
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <param name="nOrderType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean

    ''' <summary>
    ''' True if the trade condition is option-type.
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <param name="oCondition"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, ByVal oCondition As ITradeCondition) As Boolean

    ''' <summary>
    ''' Return order type for financial instrument using its index.
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <param name="nIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType

    ''' <summary>
    ''' Returns a list of order types for financial instrument type.
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <param name="anOrderTypes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer

    ''' <summary>
    ''' Gets order types support for a financial instrument type.
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <param name="nOrderType"></param>
    ''' <param name="anOrderActions"></param>
    ''' <param name="asOrderRoutes"></param>
    ''' <param name="anOrderTIFs"></param>
    ''' <param name="bAllowTimeTrigger"></param>
    ''' <remarks></remarks>
    Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)

    ''' <summary>
    ''' Gets order type support using index.
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <param name="nIndex"></param>
    ''' <param name="anOrderActions"></param>
    ''' <param name="asOrderRoutes"></param>
    ''' <param name="anOrderTIFs"></param>
    ''' <param name="bAllowTimeTrigger"></param>
    ''' <remarks></remarks>
    Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)

    ''' <summary>
    ''' True if symbol type is supported.
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean

End Interface
