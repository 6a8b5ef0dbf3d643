' Describes one alert: the symbol and chart interval it watches, a price limit with a direction,
' its status and expiry settings, optional trendline points, signal and pattern criteria, and long
' and short indicator text. Clone and CopyProperties duplicate it.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("A9CCED72-78CD-4812-B035-37BDEA636E5F")> Public Interface IAlert
    Function Clone() As IAlert
    Sub CopyProperties(ByVal oAlertSource As IAlert)
    Sub Compile()
    ''' <summary>
    ''' IndicatorTriggered takes a bLong flag, a data object and an indicator library and returns a
    ''' Boolean; the LongIndicator and ShortIndicator text is held in separate properties below.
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
    ''' RTField and Status use the enums declared in IAlertManager, so both interfaces share one set
    ''' of alert kinds and states.
    ''' </summary>
    Property RTField() As IAlertManager.enuAlertType
    Property Status() As IAlertManager.enuAlertStatus
    Property GTC() As Boolean
    Property Timeout() As Integer
    Property ShowChart() As Boolean
    Property DateCreated() As Date

    Property AlertType() As Integer
    Property WAVPath() As String
    Property PlayTimes() As Integer
    Property DateHit() As Date
    Property RTValueHit() As Single
    ' Trendlines
    Property Trendline() As Boolean
    ''' <summary>
    ''' The two date and price pairs define the trendline as a line through two chart points.
    ''' </summary>
    Property TrendlineDate1() As Date
    Property TrendlineDate2() As Date
    Property TrendlinePrice1() As Single
    Property TrendlinePrice2() As Single
    ' AlertSignal (DSS,  DSS1, DSS3 , Stoch50 )
    Property AlertSignalType() As Integer
    Property AlertSignalDirection() As enuSignalAlertDirections
    Property AlertAlwaysActive() As Boolean
    'User entered patterns
    Property AlertPatterns() As String()
    Property Strategy() As String
    Property LongIndicator() As String
    Property ShortIndicator() As String

End Interface
