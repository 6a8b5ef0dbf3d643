' Describes one alert on a symbol at a given periodicity and compression. It fires against either
' a Limit with a direction or a trendline given by two date/price points, and it records status,
' creation and hit details plus sound and chart options. A second group ties the alert to signal
' types, directions and named patterns. Strategy, LongIndicator and ShortIndicator hold indicator
' text that Compile and IndicatorTriggered work with, the latter testing one side chosen by bLong.
Imports System.Runtime.InteropServices

<Guid("1469BAF5-E2E3-4D3E-9B0F-781C8714C32B")>
Public Interface IAlert
    Property AlertID() As Integer
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property Limit() As Single
    Property DirectionBelow() As Boolean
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
    Property Trendline() As Boolean
    Property TrendlineDate1() As Date
    Property TrendlineDate2() As Date
    Property TrendlinePrice1() As Single
    Property TrendlinePrice2() As Single

    Property AlertSignalType() As Integer
    Property AlertSignalDirection() As enuSignalAlertDirections
    Property AlertAlwaysActive() As Boolean
    Property AlertPatterns() As String()

    ''' <summary>
    ''' Clone returns a separate alert, whereas CopyProperties overwrites this one from
    ''' oAlertSource.
    ''' </summary>
    Function Clone() As IAlert
    Sub CopyProperties(ByVal oAlertSource As IAlert)

    Property Strategy() As String
    Property LongIndicator() As String
    Property ShortIndicator() As String

    Sub Compile()
    ''' <summary>
    ''' Evaluates against the supplied data source and indicator library rather than stored ones, so
    ''' the caller controls which data is tested.
    ''' </summary>
    Function IndicatorTriggered(ByVal bLong As Boolean, ByVal oDP As IOTDP, ByVal oIndicatorLib As CIndicatorLibBase) As Boolean


End Interface
