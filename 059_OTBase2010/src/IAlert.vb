' Describes one alert: the symbol key, the timeframe, a limit with a direction flag, the real-time
' field watched, and status and hit details, plus trendline endpoints and signal settings. Clone
' returns a new instance, while CopyProperties overwrites an existing one.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("E1C9539A-3154-4429-88AD-1F6183B1E192")> _
Public Interface IAlert
    Function Clone() As IAlert
    Sub CopyProperties(ByVal oAlertSource As IAlert)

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
    ''' RTField reuses IAlertManager.enuAlertType, so negative values name signal or pattern alerts
    ''' and positive values name a quote field.
    ''' </summary>
    Property RTField() As IAlertManager.enuAlertType
    Property Status() As IAlertManager.enuAlertStatus
    Property GTC() As Boolean
    Property DateCreated() As Date
    Property AlertType() As Integer
    Property WAVPath() As String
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
End Interface
