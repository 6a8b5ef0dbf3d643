' Declares a store of IOrderNotification records identified by six fields together: account,
' symbol, country, exchange, symbol type and date. RemoveNotification, ContainsNotification and
' the default Notification property all take that same six-part key. AddNotification takes the
' record itself, whose properties carry the same six fields.
Imports System.Runtime.InteropServices

<Guid("0ADAA9E1-AD33-4900-B2DB-FA30302FC91E")> Public Interface IOrderNotificationCollection
    '==========================================================================================================
    '= Methods
    '==========================================================================================================
    Sub ClearNotifications()

    Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
            ByVal dDate As Date)
    Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
            ByVal dDate As Date) As Boolean
    Sub AddNotification(ByVal oNotification As IOrderNotification)

    ''' <summary>
    ''' Returns an array rather than a List, as Notifications does.
    ''' </summary>
    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()

    '==========================================================================================================
    '= Properties
    '==========================================================================================================
    Default Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
            ByVal dDate As Date) As IOrderNotification
    ReadOnly Property Notifications() As IOrderNotification()
    ReadOnly Property NumNotifications() As Integer

End Interface
