' Describes a single alert as COM-visible properties. These cover the symbol and bar periodicity
' it watches, the threshold it uses (Limit, DirectionBelow, RTField) and its lifecycle (Status,
' GTC, Timeout, DateCreated, DateHit, RTValueHit). They also cover how it is presented (WAVPath,
' PlayTimes, ShowChart). Status and RTField reuse the enums nested in IAlertManager, and
' IndicatorTriggered works against a data object and indicator library that the caller supplies.
Option Strict On
Imports System.Runtime.InteropServices
<Guid("2F6EB182-60DE-4615-8437-F6653F6E0124")> _
Public Interface IAlert

    Function Clone() As IAlert
    Sub CopyProperties(ByVal oAlertSource As IAlert)
    Sub Compile()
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
    Property RTField() As IAlertManager.enuAlertType ' can be getrtfieldvalue enuField and additionaly: NewSignal, NewPattern, SRLevel, and pricetarget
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
    ''' <summary>
    ''' The two anchor points of a trendline alert are (TrendlineDate1, TrendlinePrice1) and
    ''' (TrendlineDate2, TrendlinePrice2).
    ''' </summary>
    Property TrendlineDate1() As Date
    Property TrendlineDate2() As Date
    Property TrendlinePrice1() As Single
    Property TrendlinePrice2() As Single
    Property AlertSignalType() As Integer
    Property AlertSignalDirection() As enuSignalAlertDirections
    Property AlertAlwaysActive() As Boolean
    Property AlertPatterns() As String()
    Property Strategy() As String
    Property LongIndicator() As String
    Property ShortIndicator() As String
End Interface
