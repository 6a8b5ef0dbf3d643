' Declares a sortable position in one instrument for one account: its identity, underlying
' instrument, option contract, entry and exit details, live quantities, profit figures and a list
' of transactions. Transactions are added, edited and deleted through methods, then read back one
' at a time through the default Transaction property or all at once through Transactions. Clone,
' CopyProperties, ToBinary and FromBinary duplicate and stream the position in the same way as the
' matching IOrder methods.
Imports System
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("F2CEC09A-34C1-4BB0-BF35-96AE2F296803")>
Public Interface IPosition
    Inherits IComparable

#Region " Structs "
    ''' <summary>
    ''' A value type, so Transaction(nIndex) returns a copy, and setting a field on that copy leaves
    ''' the position's stored transaction unchanged; EditTransaction is how stored values are
    ''' changed.
    ''' </summary>
    <Guid("505B86BE-652C-47A8-B471-3A0EE76BC221")>
    Structure TypePositionTransaction
        ''' <summary>
        ''' MarshalAs BStr makes the order number cross COM as a BSTR string.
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
#End Region

#Region " Methods "
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

    Function Clone() As IPosition
    Sub CopyProperties(ByVal oPositionSource As IPosition)

    ''' <summary>
    ''' Parameter order differs from the structure's field order, with bMultiLeg placed before
    ''' fQuantity. EditTransaction has no bMultiLeg or dFees parameter, so neither value is passed
    ''' when a transaction is edited.
    ''' </summary>
    Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal bMultiLeg As Boolean, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double)
    Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)
    Sub DeleteTransaction(ByVal nTransNumber As Integer)
#End Region

#Region " Properties "
    Property AccountName() As String
    Property ContractId() As Integer
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property UnderlyerSymbol() As String
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType
    Property ManagerID() As String

    '   Option Contract Data
    '   ======================================================================================================
    Property OptionContract() As IOption
    Property PriceFactor() As Double
    Property Margin() As Double

    '   Position Specific Properties
    '   ======================================================================================================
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
    ''' <summary>
    ''' Aggregate, closeable and pending buy and sell quantities are independent settable Singles;
    ''' the interface derives none of them from another.
    ''' </summary>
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
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypePositionTransaction
    ReadOnly Property Transactions() As TypePositionTransaction()
#End Region
End Interface
