Imports System.Runtime.InteropServices

''' <summary>
''' Represents the order notification object for keeping track of notified orders.
''' </summary>
<Guid("8235C434-BC16-4172-B186-DC8C519E0E36")> _
Public Interface IOrderNotification
    Inherits IComparable

    ''' <summary>
    ''' Gets or sets a name of the object.
    ''' </summary>
    ''' <remarks></remarks>
    Property AccountName() As String

    ''' <summary>
    ''' Gets or sets the symbol of the position.
    ''' </summary>
    ''' <remarks></remarks>
    Property Symbol() As String

    ''' <summary>
    ''' Gets or sets symbol country.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Country() As String

    ''' <summary>
    ''' Gets or sets symbol exchange.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Exchange() As String

    ''' <summary>
    ''' Gets or sets the type of symbol.
    ''' </summary>
    ''' <remarks></remarks>
    Property SymbolType() As enuSymbolType

    ''' <summary>
    ''' Gets or sets the periodicity type (intraday, daily, weekly, monthly).
    ''' </summary>
    ''' <remarks></remarks>
    Property Periodicity() As enuPeriodicity

    ''' <summary>
    ''' Gets or sets the periodicity compression factor for intraday periodicities.
    ''' </summary>
    ''' <remarks></remarks>
    Property Compression() As Short

    ''' <summary>
    ''' Gets or sets the date and time of the notified order.
    ''' </summary>
    ''' <remarks></remarks>
    Property [Date]() As Date

    ''' <summary>
    ''' Gets or sets the profit buy or sell level of the notified order.
    ''' </summary>
    ''' <remarks></remarks>
    Property ProfitStopLevel() As Double

    ''' <summary>
    ''' Gets or sets the loss cover or short level of the notified order.
    ''' </summary>
    ''' <remarks></remarks>
    Property LossStopLevel() As Double

    ''' <summary>
    ''' Gets or sets the acknowledged status.
    ''' </summary>
    ''' <remarks></remarks>
    Property Acknowledged() As Boolean
End Interface
