' Holds order notifications and finds them by a six-part key of account, symbol, country,
' exchange, symbol type and date, with bulk access per account or as one array.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("9BFC1BDD-534E-42AB-B87C-DE5E81088A9E")> _
Public Interface IOrderNotificationCollection

    Sub ClearNotifications()
    ''' <summary>
    ''' The key omits Periodicity and Compression, so these lookups cannot tell apart notifications
    ''' that differ only in those two values.
    ''' </summary>
    Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, _
                           ByVal sCountry As String, ByVal sExchange As String, _
                           ByVal nSymbolType As enuSymbolType, _
                           ByVal dDate As Date)
    Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, _
                                  ByVal sCountry As String, ByVal sExchange As String, _
                                  ByVal nSymbolType As enuSymbolType, _
                                  ByVal dDate As Date) As Boolean
    Sub AddNotification(ByVal oNotification As IOrderNotification)
    Function NotificationsByAccount(ByVal sAccountName As String) _
            As IOrderNotification()

    ''' <summary>
    ''' Declared read-write with the same six keys, so a caller can assign a notification under a
    ''' key as well as read one.
    ''' </summary>
    Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, _
                          ByVal sCountry As String, ByVal sExchange As String, _
                          ByVal nSymbolType As enuSymbolType, _
                          ByVal dDate As Date) As IOrderNotification
    ''' <summary>
    ''' Returns a plain array rather than a list; NumNotifications gives the count on its own.
    ''' </summary>
    ReadOnly Property Notifications() As IOrderNotification()
    ReadOnly Property NumNotifications() As Int32
End Interface
