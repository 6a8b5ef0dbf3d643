'	Collection of order notifications
<System.Runtime.InteropServices.Guid("D66D7FBD-D652-4DEA-9728-7196ED45D307")> _
Public Interface IOrderNotificationCollection

    ''' <summary>
    ''' Remove all order notifications
    ''' </summary>
    ''' <remarks></remarks>
    Sub ClearNotifications()

    ''' <summary>
    ''' Remove an order notification.
    ''' </summary>
    ''' <history>
    ''' </history>
    Sub RemoveNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date)


    ''' <summary>
    ''' Get the existence of an order notification.
    ''' </summary>
    ''' <param name="sAccountName">Name of account in which the order originates.</param>
    ''' <param name="sSymbol">Symbol of order to lookup.</param>
    ''' <param name="sCountry">Country of order to lookup.</param>
    ''' <param name="sExchange">Exchange of order to lookup.</param>
    ''' <param name="nSymbolType">The symbol type.</param>
    ''' <param name="dDate">The date.</param>
    ''' <returns>
    ''' True if collection contains an order with the specified order number.
    ''' </returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Function ContainsNotification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As Boolean


   ''' <summary>
   ''' Add or replace an order notificating.
   ''' </summary>
   ''' <param name="oNotification">The order notification.</param>
   ''' <history>
   ''' </history>
   Sub AddNotification(ByVal oNotification As IOrderNotification)

    ''' <summary>
    ''' Get the list of  order notifications for a particular account name.
    ''' </summary>
    ''' <param name="sAccountName">The account name</param>
    ''' <value></value>
    ''' <returns>The list of order notifications.</returns>
    ''' <remarks>
    ''' </remarks>
    ''' <history>
    ''' </history>
    Function NotificationsByAccount(ByVal sAccountName As String) As IOrderNotification()


   ''' <summary>
   ''' Get or set an order.
   ''' </summary>
    ''' <param name="sAccountName">The order notification account name.</param>
    ''' <param name="sSymbol">The order notification symbol name.</param>
    ''' <param name="sCountry">The order notification country.</param>
    ''' <param name="sExchange">The order notification exchange</param>
   ''' <param name="nSymbolType">The order notification type.</param>
   ''' <param name="dDate">The order notification date.</param>
   ''' <value>The order.</value>
   ''' <returns>The order or null if not in collection.</returns>
   ''' <remarks>
   ''' Setting to null is the same as removing from collection.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Default Property Notification(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dDate As Date) As IOrderNotification

   ''' <summary>
   ''' Get all the order notifications in the collection.
   ''' </summary>
   ''' <value></value>
   ''' <returns>The order notifications.</returns>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   ReadOnly Property Notifications() As IOrderNotification()

   ''' <summary>
   ''' Get the number of orders in the collection.
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   ReadOnly Property NumNotifications() As Integer

End Interface
