' Declares a COM-visible notification for one instrument and date, carrying profit and loss stop
' levels and an Acknowledged flag. It inherits non-generic IComparable.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("96A2A374-47C5-462A-921B-5AC41A1156B0")>
Public Interface IOrderNotification
    Inherits System.IComparable


    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    ''' <summary>
    ''' Date is a VB keyword, hence the brackets.
    ''' </summary>
    Property [Date]() As Date
    Property ProfitStopLevel() As Double
    Property LossStopLevel() As Double
    Property Acknowledged() As Boolean
End Interface
