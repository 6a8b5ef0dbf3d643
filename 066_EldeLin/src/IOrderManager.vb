' Declares the COM-visible contracts that surround orders. These include an index-based history
' list of IOrder objects and a store of notifications keyed by account, instrument and date. Two
' callback interfaces receive the IOrder involved in each order or notification event, and each
' exposes a Name. A strategy record holds entry and exit dates and masks. A capability table says
' which accounts, order types, actions, routes and times in force are supported per symbol type.
Imports System.Runtime.InteropServices

#Region "Order History Collection Interfaces"

''' <summary>
''' Unlike IOrderCollection, this list is addressed by integer position: AddOrder returns an
''' Integer, IndexOfOrder maps an order to a position, and RemoveOrderAt and the Default property
''' take one.
''' </summary>
<Guid("60805C1F-459F-4F7E-87E5-9BC105FF3938")> _
Public Interface IOrderHistoryList

#Region "Public Methods"
    Sub ClearOrders()
    Function AddOrder(ByVal oOrderHist As IOrder) As Integer
    Sub RemoveOrder(ByVal oOrderHist As IOrder)
    Sub RemoveOrderAt(ByVal nIndex As Integer)
    Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer
    ''' <summary>
    ''' This lookup goes by the order's number, not by position, so it is the way to reach an entry
    ''' when only its number is known.
    ''' </summary>
    Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder
    Function OrdersByAccount(ByVal sAccountNumber As String) As List(Of IOrder)
#End Region

#Region "Public Properties"
    Default Property Order(ByVal nIndex As Integer) As IOrder
    ReadOnly Property Orders() As List(Of IOrder)
    ReadOnly Property NumOrders() As Integer
#End Region

End Interface
#End Region

#Region "Notification Interface"
''' <summary>
''' A notification is identified by account, the four instrument parts and a date.
''' IOrderNotificationCollection takes the same six values for lookup and removal. IComparable lets
''' notifications be sorted through CompareTo.
''' </summary>
<Guid("66033B9D-B2A1-4733-AE7E-D0072934F2DF")> _
Public Interface IOrderNotification
    Inherits IComparable

#Region "Public Properties"
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    ''' <summary>
    ''' Date is a Visual Basic keyword, so the brackets are needed to use it as a property name.
    ''' </summary>
    Property [Date]() As Date
    Property ProfitStopLevel() As Double
    Property LossStopLevel() As Double
    Property Acknowledged() As Boolean
#End Region

End Interface
#End Region

#Region "Orders Notification Collection Interfaces"
''' <summary>
''' With no single key, two notifications for the same account and instrument are told apart only by
''' dDate; NotificationsByAccount and Notifications return arrays rather than lists.
''' </summary>
<Guid("D614EDD4-4F21-4F99-AEF5-3D3167E58937")> _
Public Interface IOrderNotificationCollection

#Region "Public Methods"
    Sub ClearNotifications()
    Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                           ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date)
    Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                           ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As Boolean
    Sub AddNotification(ByVal oNotification As IOrderNotification)
    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()
#End Region

#Region "Public Properties"
    Default Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                           ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As IOrderNotification
    ReadOnly Property Notifications() As IOrderNotification()
    ReadOnly Property NumNotifications() As Integer
#End Region

End Interface

''' <summary>
''' Each callback receives the IOrder concerned, and the read-only Name is how a listener identifies
''' itself.
''' </summary>
<Guid("075E1D1F-B250-4837-A7B5-D71773C78D17")> _
Public Interface IOrderNotificationEventsNotify

#Region "Interface Methods"
    Sub OrderNotificationSubmitted(ByVal oOrder As IOrder)
    Sub OrderNotificationAcknowledged(ByVal oOrder As IOrder)
    Sub OrderNotificationRemoved(ByVal oOrder As IOrder)
    Sub OrderNotificationHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderNotificationHistoryDeleted(ByVal oOrder As IOrder)
#End Region

#Region "Interface Properties"
    ReadOnly Property Name() As String
#End Region

End Interface
#End Region

#Region "Order Event Interface"
''' <summary>
''' Listener contract for order events; OrderSubmissionError is the one callback that also passes
''' the error text along with the order.
''' </summary>
<Guid("F80B80FB-90E2-419D-BE1F-E477B153AAAE")> _
Public Interface IOrderEventsNotify

#Region "Interface Methods"
    Sub OrderSubmitted(ByVal oOrder As IOrder)
    Sub OrderAcknowledged(ByVal oOrder As IOrder)
    Sub OrderExecuted(ByVal oOrder As IOrder)
    Sub OrderExecuting(ByVal oOrder As IOrder)
    Sub OrderReplacePlaced(ByVal oOrder As IOrder)
    Sub OrderReplaceRejected(ByVal oOrder As IOrder)
    Sub OrderRemoved(ByVal oOrder As IOrder)
    Sub OrderSubmissionError(ByVal oOrder As IOrder, ByVal sError As String)
    Sub OrderHistoryAdded(ByVal oOrder As IOrder)
    Sub OrderHistoryRemoved(ByVal oOrder As IOrder)
#End Region

#Region "Interface Properties"
    ReadOnly Property Name() As String
#End Region

End Interface
#End Region

#Region "Order Strategy"
''' <summary>
''' Holds a signal date and an actual date for both entry and exit, each with its own Int32 mask;
''' this interface gives the mask bits no meaning of its own.
''' </summary>
<Guid("D0D32492-3A0A-43A9-8E5F-855738F6BCDB")> _
Public Interface IOrderStrategy

    Property IsLong() As Boolean

    Property SigEntryDate() As Date
    Property SigEntryMask() As Int32
    Property EntryDate() As Date
    Property EntryMask() As Int32

    Property SigExitDate() As Date
    Property SigExitMask() As Int32
    Property ExitDate() As Date
    Property ExitMask() As Int32

End Interface
#End Region

#Region "Order Support Interface"
''' <summary>
''' AddOrderTypeSupport registers, for one symbol type and order type, the allowed actions, routes,
''' times in force and time-trigger flag. The Is...Supported queries and GetOrderTypeSupport take
''' the same symbol-type and order-type pair to read those entries back.
''' </summary>
<Guid("9157D5F8-66E6-45DD-944E-981EF97F5A9C")> _
Public Interface IOrderSupport

#Region "Account Methods"
    Sub AddAccountSupport(ByVal sAccountName As String, ByVal dMargin As Double, ByVal dCurrentEquity As Double, ByVal dCurrentBuyingPower As Double, ByVal dStartingBalance As Double, ByVal dAllocated As Double)
    Sub AddToEasyToBorrowList(ByVal listSymbols As List(Of String), ByVal nSymbolType As enuSymbolType)
    Sub RemoveAccountSupport(ByVal sAccountName As String)
    Function GetAccountName(ByVal nIndex As Integer) As String
    ''' <summary>
    ''' The array forms return names or order types through a ByRef array plus an Integer. The index
    ''' forms read one entry at a time and go with the NumSupportedAccounts and
    ''' NumSupportedOrderTypes counts.
    ''' </summary>
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    Sub GetAccountSupport(ByVal sAccountName As String, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    Sub GetAccountSupportByIndex(ByVal nIndex As Integer, ByRef dMargin As Double, ByRef dCurrentEquity As Double, ByRef dCurrentBuyingPower As Double, ByRef dStartingBalance As Double, ByRef dAllocated As Double)
    Function IsAccountSupported(ByVal sAccountName As String) As Boolean
    Function IsEasyToBorrow(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean
#End Region

#Region "Order Methods"
    ''' <summary>
    ''' Actions, routes and times in force arrive as arrays, so one call registers every allowed
    ''' value for that order type; GetOrderTypeSupport hands the same four values back ByRef.
    ''' </summary>
    Sub AddOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal anOrderActions() As IOrder.enuOrderAction, ByVal asOrderRoutes() As String, ByVal anOrderTIFs() As IOrder.enuTimeInForce, ByVal bAllowTimeTrigger As Boolean)
    Sub RemoveOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType)
    Function IsOrderTypeSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsOrderActionSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderAction As IOrder.enuOrderAction) As Boolean
    Function IsOrderRouteSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal sOrderRoute As String) As Boolean
    Function IsOrderTIFSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByVal nOrderTIF As IOrder.enuTimeInForce) As Boolean
    Function IsTimeTriggerSupported(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsOptionTypeCondition(ByVal nSymbolType As enuSymbolType, ByVal oCondition As ITradeCondition) As Boolean
    Function GetOrderType(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer) As IOrder.enuOrderType
    Function GetOrderTypes(ByVal nSymbolType As enuSymbolType, ByRef anOrderTypes() As IOrder.enuOrderType) As Integer
    Sub GetOrderTypeSupport(ByVal nSymbolType As enuSymbolType, ByVal nOrderType As IOrder.enuOrderType, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)
    Sub GetOrderTypeSupportByIndex(ByVal nSymbolType As enuSymbolType, ByVal nIndex As Integer, ByRef anOrderActions() As IOrder.enuOrderAction, ByRef asOrderRoutes() As String, ByRef anOrderTIFs() As IOrder.enuTimeInForce, ByRef bAllowTimeTrigger As Boolean)
    Function SymbolTypeSupported(ByVal nSymbolType As enuSymbolType) As Boolean
#End Region

#Region "Properties"
    ReadOnly Property NumSupportedAccounts() As Integer
    ''' <summary>
    ''' The Default member here is a read-only Integer indexed by symbol type, so
    ''' support(nSymbolType) yields a count, not an order type.
    ''' </summary>
    Default ReadOnly Property NumSupportedOrderTypes(ByVal nSymbolType As enuSymbolType) As Integer
    Property Broker() As String
    Property DefaultRoute() As String
    Property PaperBased() As Boolean
    Property AllorNone() As Boolean
    Property MaxLeverage() As Single
#End Region

End Interface
#End Region
