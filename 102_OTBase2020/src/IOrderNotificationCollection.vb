' Declares a COM-visible store of IOrderNotification entries identified by six values: account,
' symbol, country, exchange, symbol type and date. RemoveNotification, ContainsNotification and
' the default Notification property all take those six values. Listings are returned as arrays,
' not generic lists.
Imports System.Runtime.InteropServices

<Guid("61A7577C-2360-431F-8E93-D0FD69163071")>
Public Interface IOrderNotificationCollection
    Sub ClearNotifications()
    Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date)
    Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As Boolean

    Sub AddNotification(ByVal oNotification As IOrderNotification)
    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()

    ''' <summary>
    ''' This Default property has six parameters, so a lookup reads as oCollection(account, symbol,
    ''' country, exchange, type, date).
    ''' </summary>
    Default Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As IOrderNotification
    ReadOnly Property Notifications() As IOrderNotification()
    ReadOnly Property NumNotifications() As Integer
End Interface
