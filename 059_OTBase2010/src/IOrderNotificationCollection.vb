' Declares a collection of IOrderNotification items identified by account, symbol, country,
' exchange, symbol type and date, with per-account and whole-collection views returned as arrays
' rather than lists.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("85662751-4121-4A6D-B5B0-68B9C120B29B")>
Public Interface IOrderNotificationCollection
    Sub ClearNotifications()
    ''' <summary>
    ''' Remove, Contains and the default Notification property share this six-part key, so
    ''' notifications for the same symbol identity are told apart only by dDate.
    ''' </summary>
    Sub RemoveNotification(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, dDate As Date)
    Function ContainsNotification(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, dDate As Date) As Boolean
    Sub AddNotification(oNotification As IOrderNotification)
    Function NotificationsByAccount(sAccountName As String) As IOrderNotification()
    Default Property Notification(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, dDate As Date) As IOrderNotification
    ReadOnly Property Notifications As IOrderNotification()
    ReadOnly Property NumNotifications As Integer

End Interface
