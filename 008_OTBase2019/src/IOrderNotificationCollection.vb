Imports System.Runtime.InteropServices

''' <summary>
''' Represents the collection of notification orders sorted in a sequence based on the order code.
''' </summary>
<Guid("020A4F23-5336-417E-862A-6A16D33BB36C")> _
Public Interface IOrderNotificationCollection
    ''' <summary>
    ''' Exposes elements of the collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As IOrderNotification
    ''' <summary>
    ''' Returns an array of order notifications.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Notifications() As IOrderNotification()

    ''' <summary>
    ''' Returns the number of notifications in the collection.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property NumNotifications() As Integer

    ''' <summary>
    ''' Removes all elements from the collection.
    ''' </summary>
    ''' <remarks></remarks>
    Sub ClearNotifications()

    ''' <summary>
    ''' Removes an element from the collection.
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="dDate"></param>
    ''' <remarks></remarks>
    Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date)

    ''' <summary>
    ''' Returns true if item with the specified ID exists inn the collection
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <param name="sSymbol"></param>
    ''' <param name="sCountry"></param>
    ''' <param name="sExchange"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="dDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As Boolean

    ''' <summary>
    ''' Adds an element to the collection
    ''' </summary>
    ''' <param name="oNotification"></param>
    ''' <remarks></remarks>
    Sub AddNotification(ByVal oNotification As IOrderNotification)

    ''' <summary>
    ''' Returns an array of notifications for a position manager.
    ''' </summary>
    ''' <param name="sAccountName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()
End Interface
