' Describes one alert: the watched symbol and timeframe, a Limit with a DirectionBelow flag, the
' field or signal kind, status, expiry and sound options, hit details, trendline endpoints, and
' the strategy and indicator names it uses. Beyond copying, its only behaviour is Compile and
' IndicatorTriggered, which answers Boolean for the long or short side given a data object and an
' indicator library.
Option Explicit On

Imports System.Runtime.InteropServices

Imports PridaLio.IAlertManager
<Runtime.InteropServices.Guid("87DDF1D2-C45A-4CB8-8556-67C7888F19BD")>
Public Interface IAlert

  Function Clone() As IAlert
  Sub CopyProperties(ByVal oAlertSource As IAlert)

  Property AlertID As Integer
  Property Symbol As String
  Property Country As String
  Property Exchange As String
  Property SymbolType As enuSymbolType
  Property Periodicity As enuPeriodicity
  Property Compression As Int16
  Property Limit As Single
  Property DirectionBelow As Boolean
  ''' <summary>
  ''' RTField and Status use enumerations nested in IAlertManager, reachable unqualified through the
  ''' Imports above; AlertType, by contrast, is a plain Integer.
  ''' </summary>
  Property RTField As enuAlertType
  Property Status As enuAlertStatus
  Property GTC As Boolean
  Property Timeout As Integer
  Property ShowChart As Boolean
  Property DateCreated As Date
  Property AlertType As Integer
  Property WAVPath As String
  Property PlayTimes As Integer
  Property DateHit As Date
  Property RTValueHit As Single
  Property Trendline As Boolean
  Property TrendlineDate1 As Date
  Property TrendlineDate2 As Date
  Property TrendlinePrice1 As Single
  Property TrendlinePrice2 As Single
  Property AlertSignalType As Integer
  Property AlertSignalDirection As enuSignalAlertDirections
  Property AlertAlwaysActive As Boolean
  Property AlertPatterns As String()
  Property Strategy As String
  Property LongIndicator As String
  Property ShortIndicator As String

  Sub Compile()
  Function IndicatorTriggered(ByVal bLong As Boolean,
                              ByVal oDP As IOTDP,
                              ByVal oIndicatorLib As CIndicatorLibBase) As Boolean

End Interface
