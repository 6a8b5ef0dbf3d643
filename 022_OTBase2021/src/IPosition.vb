' Defines one position in one symbol for an account: identifiers, entry and exit data, quantities,
' profit and loss figures, and a list of TypePositionTransaction records. Transactions are added,
' edited and deleted by number through the three Sub methods and read through Transaction,
' Transactions and NumTransactions. A position sorts through IComparable, serialises through the
' ToBinary and FromBinary pair, and copies through Clone or CopyProperties.
Imports System.Runtime.InteropServices
<Guid("AD955B96-7205-4655-8773-BE12082871D8")> Public Interface IPosition
    Inherits IComparable
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Function Clone() As IPosition
    Sub CopyProperties(ByVal oPositionSource As IPosition)

    ''' <summary>
    ''' A value type, so Transaction hands back a copy; changing that copy's fields leaves the
    ''' stored record as it was, and changes go through EditTransaction instead.
    ''' </summary>
    <Guid("0317E591-6FFD-4FA4-BD85-5CA071D886A6")> Structure TypePositionTransaction
        ''' <summary>
        ''' MarshalAs BStr makes COM callers see the order number as a BSTR string.
        ''' </summary>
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
    ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction
    ReadOnly Property Transactions() As TypePositionTransaction()

    Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal bMultiLeg As Boolean, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double)
    ''' <summary>
    ''' Takes neither bMultiLeg nor dFees, so those two fields of a record cannot be changed through
    ''' this call.
    ''' </summary>
    Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)
    Sub DeleteTransaction(ByVal nTransNumber As Integer)
End Interface
