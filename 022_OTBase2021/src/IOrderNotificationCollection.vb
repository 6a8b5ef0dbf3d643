' Defines a collection of IOrderNotification objects addressed by a six-part key: account, symbol,
' country, exchange, symbol type and date. The remove, contains and indexed Notification members
' all take that full key, while AddNotification takes only the object, so the key comes from its
' own properties. Results come back as arrays, not generic lists.
Imports System.Runtime.InteropServices
<Guid("44AF54E4-4E5C-4D08-8D5A-C7D49EAD5002")> Public Interface IOrderNotificationCollection
    Sub ClearNotifications()
    Sub RemoveNotification(ByVal sAccountName As String, _
                           ByVal sSymbol As String, _
                           ByVal sCountry As String, _
                           ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, _
                           ByVal dDate As Date)
    Function ContainsNotification(ByVal sAccountName As String, _
                                   ByVal sSymbol As String, _
                           ByVal sCountry As String, _
                           ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, _
                           ByVal dDate As Date) As Boolean

    Sub AddNotification(ByVal oNotification As IOrderNotification)
    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()

    ''' <summary>
    ''' Readable and writable only with the full six-part key; there is no index form, so
    ''' enumeration goes through Notifications.
    ''' </summary>
    Property Notification(ByVal sAccountName As String, _
                                   ByVal sSymbol As String, _
                           ByVal sCountry As String, _
                           ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, _
                           ByVal dDate As Date) As IOrderNotification
    ReadOnly Property Notifications() As IOrderNotification()
    ReadOnly Property NumNotifications() As Int32

End Interface
