Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

'------------------------------------------------------------------------
'   The IAlert interface
<Guid("FB132A90-98BE-4790-80F5-2112D196C547")> Public Interface IAlert
    '------------------------------------------------------------------------
    '   Public object functions

    Function Clone() As IAlert
    Sub CopyProperties(ByVal oAlertSource As IAlert)

    '------------------------------------------------------------------------
    '   Properties
    Property AlertID() As Integer                   ' Unique identifier (control number) of the alert
    Property Symbol() As String                     ' Symbol
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity        ' Alert periodicity level
    Property Compression() As Short                 ' Alert periodicity compression
    ''' <summary>
    ''' Limit and RTValueHit are Single, so prices carry only about seven significant digits.
    ''' </summary>
    Property Limit() As Single                      ' Alert price level
    Property DirectionBelow() As Boolean            ' If true, fire when quote is below limit
    ''' <summary>
    ''' This field can hold the negative signal and pattern values of enuAlertType as well as the
    ''' positive quote-field numbers.
    ''' </summary>
    Property RTField() As IAlertManager.enuAlertType ' Current data field to monitor 
    ''' <summary>
    ''' The 0, 1 and 2 come from the member order of enuAlertStatus, which has no explicit values.
    ''' Reordering that enum changes what is stored here.
    ''' </summary>
    Property Status() As IAlertManager.enuAlertStatus             ' Current status of Alert (0=Active, 1=Triggered, 2=Expired)
    Property GTC() As Boolean                       ' Is the alert active only for the day or everyday?
    Property DateCreated() As Date                  ' Date the alert was created
    Property AlertType() As Integer                 ' Determines the chart type associated with an alert (1=PCD, 2=,3=Analyze, 4=Backtest, 4=RT)
    Property WAVPath() As String                    ' Path location to custom audible file
    Property DateHit() As Date                      ' Day, date and time the alert was triggered
    Property RTValueHit() As Single                 ' Quote value at the time the alert was triggered
    Property Trendline() As Boolean                 ' Indicates if this alert is an OriginalTrendline alert
    ''' <summary>
    ''' The coordinates pair up as two points: point 1 is (TrendlineDate1, TrendlinePrice1) and
    ''' point 2 is (TrendlineDate2, TrendlinePrice2).
    ''' </summary>
    Property TrendlineDate1() As Date               ' Trendline 1st point x-axis coordinate
    Property TrendlineDate2() As Date               ' Trendline 2nd point x-axis coordinate
    Property TrendlinePrice1() As Single            ' Trendline 1st point y-axis coordinate
    Property TrendlinePrice2() As Single            ' Trendline 2nd point y-axis coordinate
    Property AlertSignalType() As Integer               ' Identifies the type of Signal Alert that should be fired (1=Signal or 2=Last Signal).
    Property AlertSignalDirection() As enuSignalAlertDirections    ' Indicates the direction of the Signal Alert to be fired (1=Long, 2=Short, N/A Last Signal).
    Property AlertAlwaysActive() As Boolean
End Interface
