' Declares an alert's stored settings: the symbol by its four keys, timeframe, trigger limit and
' direction, status, dates, a WAV path, and the two date-price points of a trendline alert,
' together with cloning and property copying.
Option Strict On
<System.Runtime.InteropServices.Guid("7063F0B1-DF8A-4CD6-92DF-4D64EAAFC42D")> _
Public Interface IAlert

#Region " Methods "

    Function Clone() As IAlert

    Sub CopyProperties(oAlertSource As IAlert)

#End Region 'Methods

#Region " Properties "

    Property AlertID As Integer

    Property Symbol As String

    Property Country As String

    Property Exchange As String

    Property SymbolType As enuSymbolType

    Property Periodicity As enuPeriodicity

    Property Compression As Short

    Property Limit As Single

    Property DirectionBelow() As Boolean

    ''' <summary>
    ''' RTField and Status use the enums nested in IAlertManager, so alert kinds and statuses are
    ''' defined in one place.
    ''' </summary>
    Property RTField As IAlertManager.enuAlertType

    Property Status As IAlertManager.enuAlertStatus

    Property GTC() As Boolean

    Property DateCreated As Date

    Property AlertType As Integer

    Property WAVPath As String

    Property DateHit As Date

    Property RTValueHit() As Single

    Property Trendline() As Boolean

    Property TrendlineDate1() As Date

    Property TrendlineDate2() As Date

    Property TrendlinePrice1() As Single

    Property TrendlinePrice2() As Single

    Property AlertSignalType As Integer

    Property AlertSignalDirection As enuSignalAlertDirections

    Property AlertAlwaysActive As Boolean

#End Region 'Properties

End Interface
