' Declares a collection of IOrderNotification keyed by a six-part identity: account, symbol,
' country, exchange, symbol type and date. RemoveNotification, ContainsNotification and the
' default indexer all need that full key, but AddNotification takes only the notification object.
Imports System.Runtime.InteropServices

<Guid("084E3DF7-9D23-4C8D-B9B7-F2044A58830D")> _
Public Interface IOrderNotificationCollection

    Sub ClearNotifications()
    Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date)
    Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As Boolean
    Sub AddNotification(ByVal oNotification As IOrderNotification)
    ''' <summary>
    ''' Unlike the order collections, results here come back as plain arrays rather than List(Of T).
    ''' </summary>
    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()

    Default Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As IOrderNotification
    ReadOnly Property Notifications() As IOrderNotification()
    ReadOnly Property NumNotifications() As Integer

End Interface
