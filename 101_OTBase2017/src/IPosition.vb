' Declares a single position in one instrument: its account and symbol identity, the underlyer's
' identity, and entry, exit, quantity and profit figures, plus a list of transactions. ToBinary
' and FromBinary form a pair over a BinaryWriter and BinaryReader, so a field added to one needs
' the matching write or read in the other. Transactions are added, edited and deleted by Integer
' number, and each is held as a TypePositionTransaction record.
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("8264A9A7-646F-4016-93DD-96ECB335CB5C")> _
Public Interface IPosition
    Inherits IComparable

    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Function Clone() As IPosition
    Sub CopyProperties(ByVal oPositionSource As IPosition)
    ''' <summary>
    ''' AddTransaction takes dFees and bMultiLeg, but EditTransaction takes neither. An edit made
    ''' through this interface therefore has no way to change those two fields.
    ''' </summary>
    Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal bMultiLeg As Boolean, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double)
    Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)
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
    Property RealizedPL() As Double
    Property CurrentCommission() As Double
    ReadOnly Property NumTransactions() As Integer
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction
    ReadOnly Property Transactions() As TypePositionTransaction()

    ''' <summary>
    ''' Value record for one transaction. The MarshalAs BStr attribute makes the order number
    ''' marshal as a COM BSTR string when the structure crosses into unmanaged code.
    ''' </summary>
    <Guid("BD6F36A0-EE6F-425C-94ED-3C7B17E68FBC")> _
    Structure TypePositionTransaction
        <MarshalAs(UnmanagedType.BStr)> Dim sOrderNumber As String
        Dim dTransDate As Date
        Dim nOrderAction As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType
        Dim fQuantity As Single
        Dim dPrice As Double
        Dim dCommission As Double
        Dim dFees As Double
        Dim dAmount As Double
        Dim bMultiLeg As Boolean
    End Structure

End Interface
