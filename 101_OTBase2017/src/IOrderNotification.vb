' Declares a notification for one account and instrument at a date and bar period, with profit and
' loss stop levels and an acknowledged flag. It inherits IComparable, so implementations can be
' ordered through CompareTo.
Imports System.Runtime.InteropServices

<Guid("32975B59-C646-423F-A1BC-092084E6F6D3")> _
Public Interface IOrderNotification
    Inherits IComparable

    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property [Date]() As Date
    Property ProfitStopLevel() As Double
    Property LossStopLevel() As Double
    Property Acknowledged() As Boolean

End Interface
