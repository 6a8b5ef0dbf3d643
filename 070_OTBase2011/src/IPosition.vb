Imports System.Runtime.InteropServices
'	Represents the data for a position.
<System.Runtime.InteropServices.Guid("41DAB008-0D7F-4E40-BB05-EF43A800DC8F")> _
Public Interface IPosition : Inherits IComparable

   ''' <summary>
   ''' Serialize to binary object.
   ''' </summary>
   ''' <param name="oWriter">The binary output.</param>
   ''' <remarks>
   ''' </remarks>
   Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

   ''' <summary>
   ''' Set from binary object.
   ''' </summary>
   ''' <param name="oReader">The Binary input.</param>
   ''' <remarks>
   ''' </remarks>
   Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

   ''' <summary>
   ''' Clone a position.
   ''' </summary>
   ''' <remarks>
   ''' Note that the new position will have the same symbol name.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Function Clone() As IPosition

   ''' <summary>
   ''' Copy the properties of this class to another position.
   ''' </summary>
   ''' <remarks></remarks>
   ''' <history>
   ''' </history>
   Sub CopyProperties(ByVal oPositionSource As IPosition)

   ''' <summary>
   ''' Add a transaction to the position.
   ''' </summary>
   ''' <param name="sOrderNumber">Order number of the order that to which transaction belongs.</param>
   ''' <param name="dTransDate">The date on which the transaction is executed.</param>
   ''' <param name="nOrderAction">The order action.</param>
   ''' <param name="nOrderType">The order type.</param>
   ''' <param name="fQuantity">The quantity traded.</param>
   ''' <param name="dPrice">The price at which the transaction occurs.</param>
   ''' <param name="dCommission">The commission.</param>
	''' <param name="dAmount"></param>
   ''' <remarks></remarks>
   ''' <history>
   ''' </history>
   Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)

   ''' <summary>
   ''' Edit a transaction in the position.
   ''' </summary>
   ''' <param name="sOrderNumber">Order number of the order that to which transaction belongs.</param>
   ''' <param name="dTransDate">The date on which the transaction is executed.</param>
   ''' <param name="nOrderAction">The order action.</param>
   ''' <param name="nOrderType">The order type.</param>
   ''' <param name="fQuantity">The quantity traded.</param>
   ''' <param name="dPrice">The price at which the transaction occurs.</param>
   ''' <param name="dCommission">The commission.</param>
	''' <param name="dAmount"></param>
   ''' <remarks></remarks>
   ''' <history>
   ''' </history>
   Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)

   ''' <summary>
   ''' Delete a transaction in the position.
   ''' </summary>
   ''' <remarks></remarks>
   ''' <history>
   ''' </history>
   Sub DeleteTransaction(ByVal nTransNumber As Integer)

   ''' <summary>
   ''' Get or set the name of the account the position is associated with.
   ''' </summary>
   Property AccountName() As String

   ''' <summary>
   ''' Get or set the instrument symbol.
   ''' </summary>
   Property Symbol() As String

   ''' <summary>
   ''' Get or set the instrument country.
   ''' </summary>
   Property Country() As String

   ''' <summary>
   ''' Get or set the instrument exchange.
   ''' </summary>
   Property Exchange() As String

   ''' <summary>
   ''' Get or set the type of instrument the position is for.
   ''' </summary>
   Property SymbolType() As enuSymbolType

   ''' <summary>
   ''' Get or set the symbol of the underlying (or that which is levered, e.g. futures or spot).
   ''' </summary>
   Property UnderlyerSymbol() As String

   ''' <summary>
   ''' Get or set the underlyer instrument country.
   ''' </summary>
   Property UnderlyerCountry() As String

   ''' <summary>
   ''' Get or set the underlyer instrument exchange.
   ''' </summary>
   Property UnderlyerExchange() As String

   ''' <summary>
   ''' Get or set the underlyer instrument type.
   ''' </summary>
   Property UnderlyerSymbolType() As enuSymbolType

   ''' <summary>
   ''' Get or set the manager ID.
   ''' </summary>
   Property ManagerID() As String

   ''' <summary>
   ''' Get or set the option contract.
   ''' </summary>
   Property OptionContract() As IOption

   ''' <summary>
   ''' Get or set the factor to multiply the price by to get the dollar value of a contract.
   ''' </summary>
   Property PriceFactor() As Double

   ''' <summary>
   ''' Get or set the margin in dollars.
   ''' </summary>
   ''' <value></value>
   ''' <remarks>
   ''' It is assumed the margin is large enough to cover any loss on the trade.
   ''' It is also assumed it includes transaction costs.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property Margin() As Double

   ''' <summary>
   ''' Get or set the advisory position.
   ''' </summary>
   Property Advisor() As Integer

   ''' <summary>
   ''' Get or set a comment.
   ''' </summary>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property Memo() As String

   ''' <summary>
   ''' Get or set the periodicity of the data.
   ''' </summary>
   Property Periodicity() As enuPeriodicity

   ''' <summary>
   ''' Get or set the compression.
   ''' </summary>
   Property Compression() As Short

   ''' <summary>
   ''' Get or set the Date on which the position was entered.
   ''' </summary>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property EntryDate() As Date

   ''' <summary>
   ''' Get or set the Date on which the position was exited.
   ''' </summary>
   ''' <remarks></remarks>
   ''' <history>
   ''' </history>
   Property ExitDate() As Date

   ''' <summary>
   ''' Get or set the price at which the position was entered.
   ''' </summary>
   Property EntryPrice() As Double

   ''' <summary>
   ''' Get or set the price at which the position was exited.
   ''' </summary>
   Property ExitPrice() As Double

   ''' <summary>
   ''' Get or set the bar date on which the position was entered.
   ''' </summary>
   Property BarEntryDate() As Date

   ''' <summary>
   ''' Get or set the bar date on which the position was exited.
   ''' </summary>
   Property BarExitDate() As Date

   ''' <summary>
   ''' Get or set the last price of position.
   ''' </summary>
   Property LastPrice() As Double

   ''' <summary>
   ''' Get or set the total quantity in the position.
   ''' </summary>
   ''' <remarks>
   ''' This is the sum of all transactions.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property AggregateQuantity() As Single

   ''' <summary>
   ''' Get or set the number of shares sellable on the long side of the position.
   ''' </summary>
   ''' <value></value>
   ''' <remarks>
   ''' This is the sum of shares held and shares pending to be bought minus shares
   ''' pending to be sold.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property CloseableQuantity() As Single

   ''' <summary>
   ''' Get or set the number of shares pending to be purchased.
   ''' </summary>
   ''' <value></value>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property PendingBuyQuantity() As Single

   ''' <summary>
   ''' Get or set the number of shares pending to be sold.
   ''' </summary>
   ''' <value></value>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property PendingSellQuantity() As Single

   ''' <summary>
   ''' Get or set the number of days since entry.
   ''' </summary>
   ''' <value></value>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property BarsInTrade() As Integer

   ''' <summary>
   ''' Get or set the profit or loss of the open position.
   ''' </summary>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property CurrentPL() As Double

   ''' <summary>
   ''' Get or set the realized profit or loss of the open position.
   ''' </summary>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property RealizedPL() As Double

   ''' <summary>
   ''' Get or set the commission of the open position.
   ''' </summary>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Property CurrentCommission() As Double

	''' <summary>
	''' Gets the number of transaction.
	''' </summary>
	''' <value></value>
	''' <returns>The number of transactions.</returns>
	''' <remarks>
	''' </remarks>
	''' <history>
	''' </history>
	ReadOnly Property NumTransactions() As Integer

	''' <summary>
	''' Structure that contains the fill data.
	''' </summary>
	''' <remarks>
	''' 
	''' </remarks>
	''' <history>
	''' </history>
	<System.Runtime.InteropServices.Guid("688072C4-FB68-4676-9EB6-0A799D255DB1")> _
	Structure TypePositionTransaction
		''' <summary>
		''' The structure is exposed to COM through its Guid, and BStr marshals the order number as
		''' a COM string. VB structures use sequential layout by default, so this field order is the
		''' layout unmanaged clients see; add fields only at the end and never reorder. The order
		''' number ties the transaction to the order it belongs to.
		''' </summary>
		<MarshalAs(UnmanagedType.BStr)> Public sOrderNumber As String
		''' <summary>
		''' Transaction returns this structure by value, so changing a field of the returned copy
		''' leaves the position unchanged. Use EditTransaction with the transaction number to change
		''' a stored transaction.
		''' </summary>
		Public dTransDate As Date
		''' <summary>
		''' Holds the positional IOrder.enuOrderAction value, and a zero-filled structure reads as
		''' enuNoAction.
		''' </summary>
		Public nOrderAction As IOrder.enuOrderAction
		''' <summary>
		''' Holds the positional IOrder.enuOrderType value, and a zero-filled structure reads as
		''' enuNoOrder.
		''' </summary>
		Public nOrderType As IOrder.enuOrderType
		''' <summary>
		''' AggregateQuantity is documented as the sum of these quantities. Single holds whole
		''' numbers exactly only up to 16,777,216, so larger quantities or sums lose units.
		''' </summary>
		Public fQuantity As Single
		''' <summary>
		''' Price is a Double while quantity is a Single; computing value in Double keeps the price
		''' precision.
		''' </summary>
		Public dPrice As Double
		Public dCommission As Double
		''' <summary>
		''' Last parameter of both AddTransaction and EditTransaction. Both take these fields in
		''' this order, with EditTransaction adding the transaction number in front.
		''' </summary>
		Public dAmount As Double
	End Structure

	''' <summary>
	''' Get the transaction at a specified index.
	''' </summary>
	''' <param name="nIndex">The index of the transaction.</param>
	''' <value></value>
	''' <returns>The transaction.</returns>
	''' <remarks>
	''' </remarks>
	''' <history>
	''' </history>
	Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction

	''' <summary>
	''' Get all the transactions.
	''' </summary>
	''' <value></value>
	''' <returns>The transactions.</returns>
	''' <remarks>
	''' </remarks>
	''' <history>
	''' </history>
	ReadOnly Property Transactions() As TypePositionTransaction()

End Interface
