' Declares a sortable record tying an account and instrument, at a given period and date, to
' profit and loss stop levels, with a flag for whether it has been acknowledged.
Imports System
Imports System.Runtime.InteropServices

<Guid("CAC57D27-8A84-446A-BC3B-5FAAE985743B")>
Public Interface IOrderNotification
    Inherits IComparable

#Region " Properties "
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
#End Region
End Interface
