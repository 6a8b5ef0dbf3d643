' Holds a single alert: the symbol and bar series it watches, its trigger condition, its status
' and lifetime, how it is announced, and the extra settings used by trendline, signal and strategy
' alerts. Clone and CopyProperties copy an alert.
Option Explicit On
Option Strict On


<System.Runtime.InteropServices.Guid("CC20D895-85F7-4CA1-B4A7-86248F2CE1B6")> Public Interface IAlert

    Function Clone() As IAlert

    Sub CopyProperties(ByVal oAlertSource As IAlert)
    Sub Compile()
    ''' <summary>
    ''' Takes a long-or-short flag, a data object and an indicator library and returns a Boolean;
    ''' Compile is a separate call on the same alert.
    ''' </summary>
    Function IndicatorTriggered(ByVal bLong As Boolean, ByVal oDP As IOTDP, ByVal oIndicatorLib As CIndicatorLibBase) As Boolean


    Property AlertID() As Integer
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property Limit() As Single
    Property DirectionBelow() As Boolean
    ''' <summary>
    ''' Typed with the enum nested in IAlertManager, while AlertType is a plain Integer. Under this
    ''' file's Option Strict On, moving a value from that Integer into this property needs an
    ''' explicit conversion.
    ''' </summary>
    Property RTField() As IAlertManager.enuAlertType
    Property Status() As IAlertManager.enuAlertStatus
    Property GTC() As Boolean    '' GOOD TILL CANCEL
    Property Timeout() As Integer
    Property ShowChart() As Boolean

    Property DateCreated() As Date
    ''**From AlertQuery
    Property AlertType() As Integer
    Property WAVPath() As String
    Property PlayTimes() As Integer
    Property DateHit() As Date
    Property RTValueHit() As Single
    Property Trendline() As Boolean
    Property TrendlineDate1() As Date
    Property TrendlineDate2() As Date
    Property TrendlinePrice1() As Single
    Property TrendlinePrice2() As Single

    ''**From AlertSignals
    Property AlertSignalType() As Integer
    Property AlertSignalDirection() As enuSignalAlertDirections
    Property AlertAlwaysActive() As Boolean
    Property AlertPatterns() As String()

    ''** From AlertStrategy
    Property Strategy() As String
    Property LongIndicator() As String
    Property ShortIndicator() As String

End Interface
