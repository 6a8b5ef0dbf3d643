' Declares the COM-visible contract for one position on an instrument. Each position keeps
' transactions as TypePositionTransaction records, which callers add, edit or delete by number and
' read back by index or as an array. Properties carry instrument and underlyer identity, entry and
' exit data, quantities, pending amounts and profit-and-loss figures. Clone, CopyProperties and
' the binary pair duplicate or persist a position.
Imports System.Runtime.InteropServices

#Region "Position Interface"
<Guid("F244F738-F9C9-4C5A-8148-A3076A233442")> _
Public Interface IPosition
    Inherits IComparable


#Region "Position Enums"
    ''' <summary>
    ''' Sequential layout keeps the fields in declaration order when marshalled, and BStr makes the
    ''' order number cross as a COM string; reordering or inserting fields changes that layout.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential), Guid("6EA7BF44-AEDE-44CE-B358-6A40A51F5D55")> _
    Structure TypePositionTransaction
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

#Region "Public Methods"
    ''' <summary>
    ''' FromBinary has to read back exactly what ToBinary wrote, in the same order and types,
    ''' because BinaryReader carries no field markers.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Function Clone() As IPosition
    Overloads Sub CopyProperties(ByVal oPositionSource As IPosition)

    Overloads Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, _
        ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, _
        ByVal bMultiLeg As Boolean, ByVal fQuantity As Single, ByVal dPrice As Double, _
        ByVal dCommission As Double, ByVal dFees As Double, ByVal dAmount As Double)
    ''' <summary>
    ''' Unlike AddTransaction, this parameter list has no fees or multi-leg flag, so neither value
    ''' is supplied through an edit.
    ''' </summary>
    Overloads Sub EditTransaction(ByVal nTransNumber As Integer, ByVal sOrderNumber As String, _
        ByVal dTransDate As Date, ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, _
        ByVal fQuantity As Single, ByVal dPrice As Double, ByVal dCommission As Double, ByVal dAmount As Double)
    Overloads Sub DeleteTransaction(ByVal nTransNumber As Integer)

#End Region

#Region "Public Properties"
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
    Property OptionContract() As IOption

    Property PriceFactor() As Double
    Property Margin() As Double
    Property Advisor() As Integer
    Property Memo() As String
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property EntryDate() As DateTime
    Property ExitDate() As DateTime
    Property EntryPrice() As Double
    Property ExitPrice() As Double
    Property BarEntryDate() As DateTime
    Property BarExitDate() As DateTime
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
    ''' TypePositionTransaction is a Structure, so this property hands back a copy; changing the
    ''' returned value does not touch the stored transaction, and EditTransaction is the call that
    ''' changes one.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As IPosition.TypePositionTransaction
    ReadOnly Property Transactions() As IPosition.TypePositionTransaction()
#End Region

End Interface
#End Region
