' Declares a store of order notifications keyed by account, symbol, country, exchange, symbol type
' and date together. RemoveNotification, ContainsNotification and the default Notification
' property all take that same six-part key, while AddNotification takes the whole notification
' object. Notifications and NotificationsByAccount return arrays rather than lists.
Imports System
Imports System.Runtime.InteropServices

<Guid("FA13B00A-0828-424E-8679-718E42B04468")>
Public Interface IOrderNotificationCollection
#Region " Methods "
    Sub ClearNotifications()
    Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date)
    Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As Boolean

    Sub AddNotification(ByVal oNotification As IOrderNotification)

    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()
#End Region

#Region " Properties "
    Default Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As IOrderNotification
    ReadOnly Property Notifications() As IOrderNotification()
    ReadOnly Property NumNotifications() As Integer
#End Region
End Interface
