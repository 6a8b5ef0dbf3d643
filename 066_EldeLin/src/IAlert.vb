Imports System.Runtime.InteropServices

<GuidAttribute("44DD639C-9953-4DE2-9ED7-180101B9743D")> _
Public Interface IAlert

  Property AlertID() As Integer  'WR15982 created an access violation on rvp; therefore, I added this member; also lets us get CProxies easier
  '''''''''''''''''''''''''''''''''''''''''''''''''''''''
  '  Instance Data Members
  Property Symbol() As String
  Property Country() As String
  Property Exchange() As String
  Property SymbolType() As enuSymbolType

  '-15 = Day, 0=rt, 1 = minutes, 3=ticks.
  Property Periodicity() As enuPeriodicity

  Property Compression() As Short

  Property Limit() As Single
  ''' <summary>
  ''' False means the alert fires above Limit.
  ''' </summary>
  Property DirectionBelow() As Boolean  'True for BELOW alerts

  ''' <summary>
  ''' Holds an IAlertManager.enuAlertType. Negative values select indicator, signal or pattern
  ''' alerts, and positive ones a realtime quote field.
  ''' </summary>
  Property RTField() As IAlertManager.enuAlertType

  Property Status() As IAlertManager.enuAlertStatus   'alert status
  Property GTC() As Boolean          'always active?
  Property Timeout() As Integer      'hours until expiration
  Property ShowChart() As Boolean    'display chart
  Property ShowFloatingChart() As Boolean    'display floating chart
  Property DateCreated() As Date
  Property AlertType() As Integer
  Property WAVPath() As String
  Property Voice() As String
  Property TextToVoiceText() As String
  Property PlayTimes() As Integer
  Property DateHit() As Date         'date the alert executed
  Property RTValueHit() As Single       'value of the rt field when the alert triggered

  'trendline
  Property Trendline() As Boolean
  ''' <summary>
  ''' The trendline runs through (TrendlineDate1, TrendlinePrice1) and (TrendlineDate2,
  ''' TrendlinePrice2).
  ''' </summary>
  Property TrendlineDate1() As Date
  Property TrendlineDate2() As Date
  Property TrendlinePrice1() As Single
  Property TrendlinePrice2() As Single

  'signal alert
  Property AlertSignalType() As Integer
  Property AlertSignalDirection() As enuSignalAlertDirections
  Property AlertAlwaysActive() As Boolean
  ''' <summary>
  ''' Returns an array reference, so element changes made through it are not routed through any
  ''' setter logic.
  ''' </summary>
  Property AlertPatterns() As String()
  Property Strategy() As String
  Property LongIndicator() As String
  Property ShortIndicator() As String

  '''''''''''''''''''''''''''''''''''''''''''''''''''''''
  '  Instance Methods
  Function Clone() As IAlert
  Sub CopyProperties(ByVal oAlertSource As IAlert)
  Sub Compile()
  Function IndicatorTriggered(ByVal bLong As Boolean, ByVal oDP As IOTDP, ByVal oIndicatorLib As CIndicatorLibBase) As Boolean

End Interface
