' Declares a per-symbol notification record: account, instrument, periodicity, date, profit and
' loss stop levels, and an acknowledgement flag. CompareTo is required through IComparable.
Imports System.Runtime.InteropServices

<Guid("737654D9-B0FC-4D11-87FB-4D6812CEACFF")> Public Interface IOrderNotification
    Inherits IComparable

    '==========================================================================================================
    '= Properties
    '==========================================================================================================
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    ''' <summary>
    ''' The brackets are needed because Date is a Visual Basic keyword.
    ''' </summary>
    Property [Date]() As Date
    Property ProfitStopLevel() As Double
    Property LossStopLevel() As Double

    Property Acknowledged() As Boolean

End Interface
