' Declares the COM-visible contract for one position. It holds instrument and underlyer identity,
' entry and exit data, quantities, and profit and loss figures. Its transactions are stored as
' TypePositionTransaction structures, added, edited and deleted through methods, and read back by
' index or as an array. Positions also serialize through a ToBinary/FromBinary pair, copy through
' Clone or CopyProperties, and inherit non-generic IComparable.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("D119098A-34C4-4036-A460-651E9260C8A1")>
Public Interface IPosition
    Inherits System.IComparable

    <Guid("495F42A8-C728-4946-BE24-8550E977C533")>
    Structure TypePositionTransaction
        ''' <summary>
        ''' MarshalAs BStr makes sOrderNumber cross to COM clients as a BSTR, while the other fields
        ''' marshal by their default rules.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Public sOrderNumber As String
        Public dTransDate As Date
        Public nOrderAction As IOrder.enuOrderAction
        Public nOrderType As IOrder.enuOrderType
        Public fQuantity As Single
        Public dPrice As Double
        Public dCommission As Double
        Public dFees As Double
        Public dAmount As Double
        Public bMultiLeg As Boolean
    End Structure

    Overloads Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Overloads Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Function Clone() As IPosition
    Sub CopyProperties(ByVal oPositionSource As IPosition)
    ''' <summary>
    ''' Watch the parameter order: bMultiLeg comes before fQuantity, and dFees before dAmount, so
    ''' positional callers must keep this sequence.
    ''' </summary>
    Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, _
        ByVal nOrderType As IOrder.enuOrderType, ByVal bMultiLeg As Boolean, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double)
    ''' <summary>
    ''' Unlike AddTransaction, this has no bMultiLeg or dFees parameter, and it identifies the entry
    ''' by nTransNumber.
    ''' </summary>
    Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, _
        ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)
    Sub DeleteTransaction(ByVal nTransNumber As Integer)

    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property UnderlyerSymbol() As String
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType
    Property ManagerID() As String
    Property OptionContract() As IOption

    Property PriceFactor() As Double
    Property Margin() As Double
    Property Advisor() As Integer
    Property Memo() As String
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property EntryDate() As Date
    Property ExitDate() As Date
    Property EntryPrice() As Double
    Property ExitPrice() As Double
    Property BarEntryDate() As Date
    Property BarExitDate() As Date
    Property LastPrice() As Double

    Property AggregateQuantity() As Single
    Property CloseableQuantity() As Single
    Property PendingBuyQuantity() As Single
    Property PendingSellQuantity() As Single
    Property BarsInTrade() As Integer

    Property CurrentPL() As Double
    Property CurrentPLPercent() As Double
    Property Investment() As Double
    Property RealizedPL() As Double
    Property CurrentCommission() As Double

    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' This returns the structure by value, so the caller gets a copy. VB rejects assigning
    ''' directly to a field of the property result, and changing a copied structure leaves the
    ''' position unchanged.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction
    ReadOnly Property Transactions() As TypePositionTransaction()

End Interface
