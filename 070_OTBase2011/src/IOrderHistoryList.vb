'	List of historical orders.
<System.Runtime.InteropServices.Guid("735F178E-157C-4D4C-BFE3-DC7F559D7133")> _
Public Interface IOrderHistoryList

    ''' <summary>
    ''' Remove all orders
    ''' </summary>
    ''' <remarks></remarks>
    Sub ClearOrders()

   ''' <summary>
   ''' Add an order
   ''' </summary>
   ''' <param name="oOrderHist">The order to add.</param>
   ''' <returns>
   ''' True successful.
   ''' </returns>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Function AddOrder(ByVal oOrderHist As IOrder) As Integer

   ''' <summary>
   ''' Remove an order
   ''' </summary>
   ''' <param name="oOrderHist">The order.</param>
   ''' <remarks>
   ''' If specified object not found, then no action is taken.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Sub RemoveOrder(ByVal oOrderHist As IOrder)

   ''' <summary>
   ''' Remove an order
   ''' </summary>
   ''' <param name="nIndex">Index of order to remove</param>
   ''' <remarks>
   ''' The specified index must be between 0 and Position.NumOrders-1.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Sub RemoveOrderAt(ByVal nIndex As Integer)

   ''' <summary>
   ''' Get the index of a particular order.
   ''' </summary>
   ''' <param name="oOrderHist">The fill.</param>
   ''' <returns>The index of the fill, or -1 if not found.</returns>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Function IndexOfOrder(ByVal oOrderHist As IOrder) As Integer

   ''' <summary>
   ''' Find an order given an order number.
   ''' </summary>
   ''' <param name="sOrderNumber">The order number.</param>
   ''' <returns>The order, if found.  NULL otherwise.</returns>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Function GetOrderByNumber(ByVal sOrderNumber As String) As IOrder

   ''' <summary>
   ''' Find the list of orders given an account.
   ''' </summary>
   ''' <param name="sAccountNumber">The account number.</param>
   ''' <returns>The order, if found.  NULL otherwise.</returns>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Function OrdersByAccount(ByVal sAccountNumber As String) As List(Of IOrder)

   ''' <summary>
   ''' Get or set the order at the specified index.
   ''' </summary>
   ''' <param name="nIndex">The index.</param>
   ''' <value>The new position to set.</value>
   ''' <returns>The order.</returns>
   ''' <remarks>
   ''' The specified index must be between 0 and Position.NumOrders-1.
   ''' If setting, and the index is beyond this range then the new position is added.  If setting
   ''' and the new position is null, then it is removed from the collection.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Default Property Order(ByVal nIndex As Integer) As IOrder

   ''' <summary>
   ''' Get all the history orders.
   ''' </summary>
   ''' <value></value>
   ''' <returns>All orders.</returns>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   ReadOnly Property Orders() As List(Of IOrder)

   ''' <summary>
   ''' Get the number of orders in history.
   ''' </summary>
   ''' <value></value>
   ''' <returns></returns>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   ReadOnly Property NumOrders() As Integer

End Interface
