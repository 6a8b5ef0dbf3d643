Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

''' <summary>
''' Represents the position object used for handling opened trades. A position consists of various orders used to open and close the position.
''' </summary>
<Guid("75999BC1-B7C1-412D-A8B4-18E20DDF5A4D")> _
Public Interface IPosition
    Inherits IComparable

    ' *************************************************************************
    ' * Public Interface Section
    ' *************************************************************************


    ''' <summary>
    ''' Writes the object to the binary stream.
    ''' </summary>
    ''' <param name="oWriter"></param>
    ''' <remarks></remarks>
    Sub ToBinary(ByVal oWriter As BinaryWriter)

    ''' <summary>
    ''' Reads the object from binary stream
    ''' </summary>
    ''' <param name="oReader"></param>
    ''' <remarks></remarks>
    Sub FromBinary(ByVal oReader As BinaryReader)

    ''' <summary>
    ''' Returns cloned object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Clone() As IPosition

    ''' <summary>
    ''' Copies properties from source.
    ''' </summary>
    ''' <param name="oPositionSource"></param>
    ''' <remarks></remarks>
    Sub CopyProperties(ByVal oPositionSource As IPosition)

    ''' <summary>
    ''' Adds transaction to the array of transactions and update position calculations.
    ''' </summary>
    ''' <param name="sOrderNumber"></param>
    ''' <param name="dTransDate"></param>
    ''' <param name="nOrderAction"></param>
    ''' <param name="nOrderType"></param>
    ''' <param name="bMultiLeg"></param>
    ''' <param name="fQuantity"></param>
    ''' <param name="dPrice"></param>
    ''' <param name="dCommission"></param>
    ''' <param name="dFees"></param>
    ''' <param name="dAmount"></param>
    ''' <remarks></remarks>
    Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal bMultiLeg As Boolean, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double)

    ''' <summary>
    ''' Edits transaction.
    ''' </summary>
    ''' <param name="nTransNumber"></param>
    ''' <param name="nOrderAction"></param>
    ''' <param name="nOrderType"></param>
    ''' <param name="sOrderNumber"></param>
    ''' <param name="dTransDate"></param>
    ''' <param name="fQuantity"></param>
    ''' <param name="dPrice"></param>
    ''' <param name="dCommission"></param>    
    ''' <param name="dAmount"></param>
    ''' <remarks></remarks>
    Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)

    ''' <summary>
    ''' Deletes transaction from the transaction array
    ''' </summary>
    ''' <param name="nTransNumber"></param>
    ''' <remarks></remarks>
    Sub DeleteTransaction(ByVal nTransNumber As Integer)

    ''' <summary>
    ''' Gets or sets account to which position belongs.
    ''' </summary>
    ''' <remarks></remarks>
    Property AccountName() As String

    ''' <summary>
    ''' Gets or sets the symbol of the position.
    ''' </summary>
    ''' <remarks></remarks>
    Property Symbol() As String

    ''' <summary>
    ''' Gets or sets symbol country.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Country() As String


    ''' <summary>
    ''' Gets or sets symbol exchange.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Exchange() As String

    ''' <summary>
    ''' Gets or sets the type of symbol.
    ''' </summary>
    ''' <remarks></remarks>
    Property SymbolType() As enuSymbolType

    ''' <summary>
    ''' Returns underlyer symbol
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property UnderlyerSymbol() As String

    ''' <summary>
    ''' Returns underlyer country
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property UnderlyerCountry() As String

    ''' <summary>
    ''' Returns underlyer exchange
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property UnderlyerExchange() As String

    ''' <summary>
    ''' Returns underlyer symbol type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property UnderlyerSymbolType() As enuSymbolType


    ''' <summary>
    ''' Gets or sets ID of position manager or this position.
    ''' </summary>
    ''' <remarks></remarks>
    Property ManagerID() As String

    ''' <summary>
    ''' Gets or sets option contract object.
    ''' </summary>
    ''' <remarks></remarks>
    Property OptionContract() As IOption

    ''' <summary>
    ''' Gets or sets symbol price factor.
    ''' </summary>
    ''' <remarks></remarks>
    Property PriceFactor() As Double

    ''' <summary>
    ''' Gets or sets margin requirement for one contract.
    ''' </summary>
    ''' <remarks></remarks>
    Property Margin() As Double

    ''' <summary>
    ''' Account advisor object.
    ''' </summary>
    ''' <remarks></remarks>
    Property Advisor() As Integer

    ''' <summary>
    ''' Memo property
    ''' </summary>
    ''' <remarks></remarks>
    Property Memo() As String

    ''' <summary>
    ''' Gets or sets the periodicity type (intraday, daily, weekly, monthly).
    ''' </summary>
    ''' <remarks></remarks>
    Property Periodicity() As enuPeriodicity

    ''' <summary>
    ''' Gets or sets the periodicity compression factor for intraday periodicities.
    ''' </summary>
    ''' <remarks></remarks>
    Property Compression() As Short

    ''' <summary>
    ''' Gets or sets the date and time of the entry.
    ''' </summary>
    ''' <remarks></remarks>
    Property EntryDate() As Date

    ''' <summary>
    ''' Gets or sets the date and time of the exit.
    ''' </summary>
    ''' <remarks></remarks>
    Property ExitDate() As Date

    ''' <summary>
    ''' Gets or sets the entry price of the position.
    ''' </summary>
    ''' <remarks></remarks>
    Property EntryPrice() As Double

    ''' <summary>
    ''' Gets or sets the exit price of the position.
    ''' </summary>
    ''' <remarks></remarks>
    Property ExitPrice() As Double

    ''' <summary>
    ''' Gets or sets the entry bar date/time.
    ''' </summary>
    ''' <remarks></remarks>
    Property BarEntryDate() As Date

    ''' <summary>
    ''' Gets or sets the exit bar date/time.
    ''' </summary>
    ''' <remarks></remarks>
    Property BarExitDate() As Date

    ''' <summary>
    ''' Gets or sets the last price of the position.
    ''' </summary>
    ''' <remarks></remarks>
    Property LastPrice() As Double


    ''' <summary>
    ''' Gets or sets active aggregate quantity (long - positive, short - negative).
    ''' </summary>
    ''' <remarks></remarks>
    Property AggregateQuantity() As Single

    ''' <summary>
    ''' Gets and sets the quantity which can be closed.
    ''' </summary>
    ''' <remarks></remarks>
    Property CloseableQuantity() As Single

    ''' <summary>
    ''' Gets or sets quantity of the pending (not executed) buy orders.
    ''' </summary>
    ''' <remarks></remarks>
    Property PendingBuyQuantity() As Single

    ''' <summary>
    ''' Gets or sets quantity of the pending (not executed) sell orders.
    ''' </summary>
    ''' <remarks></remarks>
    Property PendingSellQuantity() As Single

    ''' <summary>
    ''' Returns number of bars the position is open.
    ''' </summary>
    ''' <remarks></remarks>
    Property BarsInTrade() As Integer

    ''' <summary>
    ''' Gets or sets current position profit/loss.
    ''' </summary>
    ''' <remarks></remarks>
    Property CurrentPL() As Double

    ''' <summary>
    ''' Gets or sets percentage profit/loss.
    ''' </summary>
    ''' <remarks></remarks>
    Property CurrentPLPercent() As Double

    ''' <summary>
    ''' Investment required to take position.
    ''' </summary>
    ''' <remarks></remarks>
    Property Investment() As Double

    ''' <summary>
    ''' Realized position P/L after partial or full closing.
    ''' </summary>
    ''' <remarks></remarks>
    Property RealizedPL() As Double

    ''' <summary>
    ''' Aggregate commission paid for the position.
    ''' </summary>
    ''' <remarks></remarks>
    Property CurrentCommission() As Double

    ''' <summary>
    ''' Number of lines in the position history
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' Gets the transaction from the transaction array
    ''' </summary>
    ''' <param name="nIndex">valid integer in the range from 0 to n-1, where n is the number of transactions</param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction

    ''' <summary>
    ''' All trade transactions stored in array
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Transactions() As TypePositionTransaction()

    ''' <summary>
    ''' This is a value type, so Transaction(nIndex) returns a copy, and changing its fields leaves
    ''' the stored transaction unchanged. Use EditTransaction or DeleteTransaction to change stored
    ''' data. A VB Structure is laid out sequentially by default, so reordering or retyping fields
    ''' changes the layout seen by COM clients.
    ''' </summary>
    <Guid("82BE3F75-7993-4299-800E-56A4FE3215A6")> _
    Structure TypePositionTransaction
        ''' <summary>
        ''' Marshaled as a COM BSTR when the structure is passed to COM clients.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Public sOrderNumber As String
        ''' <summary>
        ''' An unset date holds Date.MinValue.
        ''' </summary>
        Public dTransDate As Date
        ''' <summary>
        ''' An unset action is 0 (enuNoAction), and an unset nOrderType is 0 (enuNoOrder).
        ''' </summary>
        Public nOrderAction As IOrder.enuOrderAction
        Public nOrderType As IOrder.enuOrderType
        ''' <summary>
        ''' Single, so fractional quantities are allowed, but whole counts above 16,777,216 are not
        ''' all exact.
        ''' </summary>
        Public fQuantity As Single
        Public dPrice As Double
        Public dCommission As Double
        ''' <summary>
        ''' Fees are set through AddTransaction. EditTransaction has no fee parameter, so changing
        ''' fees means deleting the transaction and adding it again.
        ''' </summary>
        Public dFees As Double
        ''' <summary>
        ''' Passed in separately from price, quantity and commission; this contract does not derive
        ''' it from them.
        ''' </summary>
        Public dAmount As Double
        ''' <summary>
        ''' Also set only through AddTransaction, since EditTransaction takes no multi-leg flag.
        ''' </summary>
        Public bMultiLeg As Boolean
    End Structure


End Interface
