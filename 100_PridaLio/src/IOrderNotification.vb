' Declares a sortable order notification keyed by account, symbol, country, exchange, symbol type
' and date, carrying profit and loss stop levels and an acknowledged flag.
Imports System.Runtime.InteropServices

<Guid("CA0B8CF5-D1F9-4E89-9B75-BD2FE270DB0B")> _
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
