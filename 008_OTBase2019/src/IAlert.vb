' Describes one price, trendline, indicator, pattern or signal alert. It covers the symbol and bar
' settings watched, the trigger settings, and the date and value recorded when it fired. Its field
' and status types come from the enums declared in IAlertManager. IndicatorTriggered is evaluated
' against a data object and an indicator library that the caller supplies.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("95F41036-6D17-498F-8E2D-6309E29A1A8C")> _
Public Interface IAlert

    '
    '   Methods
    Function Clone() As IAlert
    Sub CopyProperties(ByVal oAlertSource As IAlert)
    Sub Compile()
    Function IndicatorTriggered(ByVal bLong As Boolean, ByVal oDP As IOTDP, ByVal oIndicatorLib As CIndicatorLibBase) As Boolean

    '
    '   Alert Properties
    Property AlertID() As Integer
    Property Symbol() As String
    Property Country() As String
    Property Exchange As String
    Property SymbolType As enuSymbolType
    Property Periodicity As enuPeriodicity
    Property Compression As Short

    Property Limit() As Single
    Property DirectionBelow() As Boolean
    Property RTField() As IAlertManager.enuAlertType

    Property Status() As IAlertManager.enuAlertStatus
    Property GTC() As Boolean
    Property Timeout() As Integer
    Property ShowChart() As Boolean
    Property DateCreated() As Date
    Property AlertType As Integer
    Property WAVPath As String
    Property PlayTimes As Integer

    Property DateHit() As Date
    Property RTValueHit() As Single

    ''' <summary>
    ''' When Trendline is set, the two date and price pairs give the line's end points.
    ''' </summary>
    Property Trendline() As Boolean
    Property TrendlineDate1() As Date
    Property TrendlineDate2() As Date
    Property TrendlinePrice1() As Single
    Property TrendlinePrice2() As Single

    Property AlertSignalType As Integer
    Property AlertSignalDirection As enuSignalAlertDirections
    Property AlertAlwaysActive As Boolean
    Property AlertPatterns As String()
    Property Strategy As String
    Property LongIndicator As String
    Property ShortIndicator As String
End Interface
