' Describes one notification for an account and symbol at a date and bar period, holding profit
' and loss stop levels and an acknowledged flag; it is sortable through IComparable.
Imports System.Runtime.InteropServices
<Guid("EFABE2BD-85DD-4F0F-861C-A0253FA12AF5")> Public Interface IOrderNotification
    Inherits IComparable

    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    ''' <summary>
    ''' Date is in brackets because it is a Visual Basic keyword.
    ''' </summary>
    Property [Date]() As Date
    Property ProfitStopLevel() As Double
    Property LossStopLevel() As Double
    Property Acknowledged() As Boolean
End Interface
