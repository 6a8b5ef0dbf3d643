' Records what a broker supports and answers yes-or-no questions about it. Accounts are registered
' with margin, equity, buying power, starting balance and allocation; order types are registered
' per symbol type with allowed actions, routes, time-in-force values and a time-trigger flag. The
' Is functions query by those same keys, while the Get routines hand values back through ByRef
' arguments, addressed either by name or by an Int32 position. Broker-wide settings such as the
' default route, paper trading and maximum leverage sit in plain properties.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("DF875E4B-1301-4AE8-B452-D5F00F134F25")> _
Public Interface IOrderSupport

#Region " IOrderSupport accessor functions "

    ''' <summary>
    ''' GetAccountSupport and GetAccountSupportByIndex return the same five Double figures, in this
    ''' order, through ByRef arguments.
    ''' </summary>
    Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, _
                          ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, _
                          ByVal dStartingBalance As Double, ByVal dAllocated As Double)

    ''' <summary>
    ''' Takes a whole list of symbols for one symbol type, whereas IsEasyToBorrow asks about a
    ''' single symbol under a symbol type.
    ''' </summary>
    Sub AddToEasyToBorrowList(ByVal listSymbols As List(Of String), _
                              ByVal nSymbolType As enuSymbolType)


    Sub RemoveAccountSupport(ByVal sAccountName As String)

    Function GetAccountName(ByVal nIndex As Int32) As String

    ''' <summary>
    ''' The array is ByRef so the implementation can create a new array and assign it to the
    ''' caller's variable; an Int32 is returned alongside it.
    ''' </summary>
    Function GetAccountNames(ByRef asAccountNames() As String) As Int32

    Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, _
                          ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, _
                          ByRef dStartingBalance As Double, ByRef dAllocated As Double)

    ''' <summary>
    ''' Same five outputs as GetAccountSupport, but the account is addressed by an Int32 position
    ''' rather than by name, as in GetAccountName.
    ''' </summary>
    Sub GetAccountSupportByIndex(ByVal nIndex As Int32, ByRef dMargin As Double, _
                                 ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, _
                                 ByRef dStartingBalance As Double, ByRef dAllocated As Double)

    Function IsAccountSupported(ByVal sAccountName As String) As Boolean

    Function IsEasyToBorrow(ByVal sSymbol As String, _
                            ByVal nSymbolType As enuSymbolType) As Boolean


    ''' <summary>
    ''' Support is keyed by the pair of symbol type and order type; the three arrays are lists of
    ''' the values that IsOrderActionSupported, IsOrderRouteSupported and IsOrderTIFSupported each
    ''' take one of for that same pair.
    ''' </summary>
    Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, _
                            ByVal nOrderType As IOrder.enuOrderType, _
                            ByVal anOrderActions() As IOrder.enuOrderAction, _
                            ByVal asOrderRoutes() As String, _
                            ByVal anOrderTIFs() As IOrder.enuTimeInForce, _
                            ByVal bAllowTimeTrigger As Boolean)

    Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, _
                               ByVal nOrderType As IOrder.enuOrderType)

    ''' <summary>
    ''' Checks the pair alone; each of the three checks below adds one more value, an action, route
    ''' or time-in-force, to the same pair.
    ''' </summary>
    Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, _
                                  ByVal nOrderType As IOrder.enuOrderType) As Boolean

    Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, _
                                    ByVal nOrderType As IOrder.enuOrderType, _
                                    ByVal nOrderAction As IOrder.enuOrderAction) _
            As Boolean

    Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, _
                                   ByVal nOrderType As IOrder.enuOrderType, _
                                   ByVal sOrderRoute As String) As Boolean

    Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, _
                                 ByVal nOrderType As IOrder.enuOrderType, _
                                 ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean


    ''' <summary>
    ''' Answers for the flag that AddOrderTypeSupport and GetOrderTypeSupport carry as
    ''' bAllowTimeTrigger for the same pair.
    ''' </summary>
    Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, _
                                    ByVal nOrderType As IOrder.enuOrderType) As Boolean

    ''' <summary>
    ''' Unlike the other checks it takes a whole trade condition rather than an order type, judged
    ''' within a symbol type.
    ''' </summary>
    Function IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, _
                                   ByVal oCondition As ITradeCondition) As Boolean

    Function GetOrderType(ByVal nSymbolType As enuSymbolType, _
                          ByVal nIndex As Int32) As IOrder.enuOrderType

    ''' <summary>
    ''' Per-symbol-type counterpart to GetAccountNames: a ByRef array of order types plus an Int32
    ''' result, while GetOrderType fetches one by index.
    ''' </summary>
    Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, _
                           ByRef anOrderTypes() As IOrder.enuOrderType) As Int32

    ''' <summary>
    ''' Returns through ByRef the four values that AddOrderTypeSupport takes, in the same order, for
    ''' the given pair.
    ''' </summary>
    Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, _
                            ByVal nOrderType As IOrder.enuOrderType, _
                            ByRef anOrderActions() As IOrder.enuOrderAction, _
                            ByRef asOrderRoutes() As String, _
                            ByRef anOrderTIFs() As IOrder.enuTimeInForce, _
                            ByRef bAllowTimeTrigger As Boolean)

    ''' <summary>
    ''' Same outputs as GetOrderTypeSupport, but the order type is picked by an Int32 position
    ''' within the symbol type.
    ''' </summary>
    Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, _
                                   ByVal nIndex As Int32, _
                                   ByRef anOrderActions() As IOrder.enuOrderAction, _
                                   ByRef asOrderRoutes() As String, _
                                   ByRef anOrderTIFs() As IOrder.enuTimeInForce, _
                                   ByRef bAllowTimeTrigger As Boolean)


    ''' <summary>
    ''' Check whether SymbolType is supported
    ''' </summary>
    ''' <returns>True/False</returns>
    Function SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean


    ReadOnly Property NumSupportedAccounts() As Int32

    ''' <summary>
    ''' A parameterised read-only property, so the count is always asked for one symbol type rather
    ''' than over all of them.
    ''' </summary>
    ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Int32

    Property Broker() As String
    Property DefaultRoute() As String
    Property PaperBased() As Boolean
    Property AllorNone() As Boolean
    Property MaxLeverage() As Single

#End Region

End Interface
