' Describes one order notification: the account and instrument it concerns, the bar period, profit
' and loss stop levels and an acknowledged flag; implementations must also be comparable.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("5D6AE419-9E1E-4A66-BA17-37D698FE924B")> _
Public Interface IOrderNotification
    Inherits IComparable

    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Int16
    ''' <summary>
    ''' Brackets are needed because Date is a Visual Basic keyword.
    ''' </summary>
    Property [Date]() As Date
    Property ProfitStopLevel() As Double
    Property LossStopLevel() As Double
    Property Acknowledged() As Boolean
End Interface
