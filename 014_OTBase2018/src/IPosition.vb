' Declares a position on one instrument together with the transaction history behind it.
' Transactions are rows of TypePositionTransaction: AddTransaction appends them, EditTransaction
' and DeleteTransaction change or remove them by number, and they are read back one at a time or
' as an array. Beyond identity and instrument fields, the position carries entry and exit data,
' aggregate, closeable and pending quantities, and profit and loss figures. Implementers copy
' through Clone and CopyProperties, persist through ToBinary and FromBinary, and supply CompareTo
' through IComparable.
Imports System.Runtime.InteropServices

<Guid("D235CE53-3DC9-40F5-8F17-A57FBBCA4017")> Public Interface IPosition
    Inherits IComparable
    '==========================================================================================================
    '= Transaction type structure
    '==========================================================================================================
    '- no modifier = do not show to user
    '- N = do not change from PositionManager
    '- M = Modifiable by Position Manager
    '- @ = Fixed
    '= N/A = not available yet
    '==========================================================================================================
    <Guid("E04B5BB7-897E-48D6-BFC9-71AA9FBDE21F")> Structure TypePositionTransaction
        ''' <summary>
        ''' BStr marshals the order number as a COM BSTR when the structure crosses into unmanaged
        ''' code. Fields declared with Dim in a Structure are Public.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Dim sOrderNumber As String
        Dim dTransDate As Date
        Dim nOrderAction As IOrder.enuOrderAction
        Dim nOrderType As IOrder.enuOrderType
        ''' <summary>
        ''' The quantity is a Single, while the price and money fields are Double.
        ''' </summary>
        Dim fQuantity As Single
        Dim dPrice As Double
        Dim dCommission As Double
        Dim dFees As Double
        Dim dAmount As Double
        Dim bMultiLeg As Boolean
    End Structure

    '==========================================================================================================
    '= Methods
    '==========================================================================================================
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As IO.BinaryReader)
    Function Clone() As IPosition
    Sub CopyProperties(ByVal oPositionSource As IPosition)
    ''' <summary>
    ''' The parameter order differs from the structure: bMultiLeg comes before fQuantity here, so
    ''' positional calls must follow this list.
    ''' </summary>
    Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, _
            ByVal nOrderType As IOrder.enuOrderType, ByVal bMultiLeg As Boolean, ByVal fQuantity As Single, ByVal dPrice As Double, _
            ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double)
    ''' <summary>
    ''' Unlike AddTransaction, EditTransaction has no dFees or bMultiLeg parameter, and it addresses
    ''' the row by nTransNumber.
    ''' </summary>
    Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, _
            ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, _
            ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)
    Sub DeleteTransaction(ByVal nTransNumber As Integer)

    '==========================================================================================================
    '= General Properties
    '==========================================================================================================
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

    '==========================================================================================================
    '= Position History Properties
    '=
    '= Transaction Fields:
    '=
    '= Date |  Order # | Order Action | Order Type | Order Qty | Order Price | Commissions | Fees | Amount
    '=
    '==========================================================================================================

    Property Periodicity() As enuPeriodicity
    Property Compression() As Short

    'Date when the entire position was entered or exists
    Property EntryDate() As Date
    Property ExitDate() As Date
    Property EntryPrice() As Double
    Property ExitPrice() As Double

    Property BarEntryDate() As Date
    Property BarExitDate() As Date

    '==========================================================================================================
    '= Position History Calculated Fields
    '=
    '= Profit/Loss = Calculated at any time
    '= Investment  = Calculated at any time
    '= Profit/Loss % = Calculated at any time (Profit/Loss / Investment)
    '==========================================================================================================

    Property LastPrice() As Double
    Property AggregateQuantity() As Single
    Property CloseableQuantity() As Single
    Property PendingBuyQuantity() As Single
    Property PendingSellQuantity() As Single

    Property BarsInTrade() As Integer

    'Profit / Loss
    Property CurrentPL() As Double
    ''' <summary>
    ''' The header above defines this percentage as CurrentPL divided by Investment. For example, a
    ''' CurrentPL of 50 on an Investment of 1000 gives 0.05; whether that is scaled by 100 is left
    ''' to the implementation.
    ''' </summary>
    Property CurrentPLPercent() As Double
    Property Investment() As Double
    Property RealizedPL() As Double
    Property CurrentCommission() As Double

    '==========================================================================================================
    '= Transaction count
    '==========================================================================================================
    ReadOnly Property NumTransactions() As Integer

    '==========================================================================================================
    '= Transaction access
    '==========================================================================================================
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction
    ''' <summary>
    ''' The default Transaction(nIndex) property above returns a copy, because
    ''' TypePositionTransaction is a Structure. Editing that copy changes nothing stored;
    ''' EditTransaction is how a row is changed.
    ''' </summary>
    ReadOnly Property Transactions() As TypePositionTransaction()
End Interface
