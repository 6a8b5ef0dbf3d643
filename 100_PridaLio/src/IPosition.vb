Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.IO

''' <summary>
''' One position of an account in one symbol, with its transactions, entry and exit figures and P/L.
''' IComparable lets collections sort positions. FromBinary must read exactly the fields ToBinary
''' writes, in the same order, or stored positions no longer load.
''' </summary>
<Guid("BB6EE48A-15C2-4BF6-9305-DFFD26BF8592")> _
Public Interface IPosition
    Inherits IComparable

    ' This structure identifies a transaction
    <Guid("C7919381-81EA-46A9-8803-BA6A84520F91")> _
    Structure TypePositionTransaction
        ''' <summary>
        ''' Marshalled as a BSTR so COM clients receive the order number as an ordinary string.
        ''' Field order defines the structure layout seen by COM clients, so reordering or inserting
        ''' fields breaks them.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Dim sOrderNumber As String
        ''' <summary>
        ''' The date supplied to AddTransaction or EditTransaction. It is separate from the
        ''' position's EntryDate and ExitDate.
        ''' </summary>
        Dim dTransDate As Date
        Dim nOrderAction As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType
        ''' <summary>
        ''' Single, matching the Single quantities used on the position itself, such as
        ''' AggregateQuantity and CloseableQuantity.
        ''' </summary>
        Dim fQuantity As Single
        Dim dPrice As Double
        Dim dCommission As Double
        Dim dFees As Double
        ''' <summary>
        ''' Supplied by the caller in AddTransaction rather than computed from quantity and price by
        ''' this structure.
        ''' </summary>
        Dim dAmount As Double
    End Structure

    ' Create a binary version of the position
    Sub ToBinary(ByVal oWriter As BinaryWriter)

    ' Create a position from a binary version
    Sub FromBinary(ByVal oReader As BinaryReader)

    ' Make a copy of the given position
    Function Clone() As IPosition

    ' Copy all position properties
    Sub CopyProperties(ByVal oPositionSource As IPosition)

    ' Add a transaction to the position
    Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double)

    ' Edit a transaction from the position
    Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)

    ' Remove specified transaction from the position
    Sub DeleteTransaction(ByVal nTransNumber As Integer)

    ' This property specifies the account name
    Property AccountName() As String

    ' This proeprty specifies the symbol
    Property Symbol() As String

    ' This property specifies the country of the underlyer
    Property Country() As String

    ' This property specifies the exchange of the underlyer
    ' or Optionable Exchanges, it specifies the Option Exchange
    ' for OTC Optionable Symbols, it is just OTC.
    Property Exchange() As String

    ' This property specifies the symbol type of the underlyer
    Property SymbolType() As enuSymbolType

    ' This property specifies the symbol of the underlyer (for Options)
    Property UnderlyerSymbol() As String

    ' This property specifies the country of the underlyer (for Options)
    Property UnderlyerCountry() As String

    ' This property specifies the exchange of the underlyer (for Options)
    ' For Optionable Exchanges, it specifies the exchange of the underlying
    ' For OTC Optionable Symbols, this is the OTC Option Exchange
    Property UnderlyerExchange() As String

    ' This property specifies the symbol type the underlyer (for Options)
    Property UnderlyerSymbolType() As enuSymbolType

    ' This property specifies the manager id associated with the position
    Property ManagerID() As String

    ' This property contains option contract information (for Options)
    Property OptionContract() As IOption

    ' This property is a scalar used to mulitply the portfolio value
    Property PriceFactor As Double

    ' This field tracks the margin requirement for Futures and Forex
    Property Margin() As Double

    ' This property contains advisor info
    Property Advisor() As Integer

    ' This property contains any user-entered memo for the position
    Property Memo() As String

    ' This field contains the default periodicity for the symbol
    Property Periodicity() As enuPeriodicity

    ' This field contain the default compression for the symbol
    Property Compression() As Short

    ' This field contains the initial date the position was opened (resets with reset)
    Property EntryDate() As Date

    ' This field contains the final date when the position was closed
    Property ExitDate() As Date

    ' This field contains the average entry price  (resets with reset)
    Property EntryPrice() As Double

    ' This field contains the average exit price
    Property ExitPrice() As Double

    ' This field contains the bar date when the position was entered
    Property BarEntryDate() As Date

    ' This field contains the bar date when the position was exited
    Property BarExitDate() As Date

    ' This field containst the last Price
    Property LastPrice() As Double

    ' This field contains the current quantity open in the position
    Property AggregateQuantity() As Single

    ' This field contains the current quantity open available for close
    Property CloseableQuantity() As Single

    ' This field contains the total pending buy quantity
    Property PendingBuyQuantity() As Single

    ' This field contains the total pending sell quantity
    Property PendingSellQuantity() As Single

    ' This field contains the number of bars in trades (resets with reset)
    Property BarsInTrade() As Integer

    ' This field contains the last computed total P/L
    Property CurrentPL() As Double

    ' This field contains the last computed total realized P/L
    Property RealizedPL() As Double

    ' This field contains the last computed total commission & fees
    Property CurrentCommission() As Double

    ' This property gets the number of transactions in the position
    ReadOnly Property NumTransactions() As Integer

    ' This property provides array access to the private Transactions
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction

    ' This property provides array access to the private Transactions (for C# access only)
    ReadOnly Property Transactions() As TypePositionTransaction()
End Interface
