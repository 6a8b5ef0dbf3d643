Imports System.Runtime.InteropServices

''' <summary>
''' Notifications are keyed by account, symbol, country, exchange, symbol type and date together.
''' RemoveNotification, ContainsNotification and the indexer all need the full six-part key. The
''' Guid is the COM interface ID that clients bind to.
''' </summary>
<Guid("AE103317-4D13-40BF-B51A-5C1D5A03BE9A")> _
Public Interface IOrderNotificationCollection

    ' Clear everything
    Sub ClearNotifications()

    ' Remove the specified item
    Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date)

    ' Find out whether or not the specified notification exists
    Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As Boolean

    ' Add the specified Notification or update it if it exists
    Sub AddNotification(ByVal oNotification As IOrderNotification)

    ' Get all notifications associated with the specified Account
    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()

    ' Indexer that returns the specified Notification
    Default Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As IOrderNotification

    ' Get all notifications in the collection
    ReadOnly Property Notifications() As IOrderNotification()

    ' Get the number of Notifications in the collection
    ReadOnly Property NumNotifications() As Integer

End Interface
