' Declares what an order notification holds: the account and market identity of a symbol, its bar
' timing, a date, profit and loss stop levels and an acknowledged flag, under a fixed COM GUID.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' It inherits the non-generic IComparable, so CompareTo takes Object.
''' </summary>
<Guid("9658EDA6-94F7-4299-8D8E-70D73B394714")>
Public Interface IOrderNotification
    Inherits System.IComparable
    Property AccountName As String
    Property Symbol As String
    Property Country As String
    Property Exchange As String
    Property SymbolType As enuSymbolType
    Property Periodicity As enuPeriodicity
    Property Compression As Short
    Property [Date] As Date
    Property ProfitStopLevel As Double
    Property LossStopLevel As Double
    Property Acknowledged As Boolean
End Interface
