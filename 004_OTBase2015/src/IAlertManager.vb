' Manages alerts: creating regular, group and trendline alerts, editing, updating and removing
' them by integer ID, showing or hiding the alert view, and importing alerts from two database
' paths. It inherits IDisposable, so its owner should dispose it when done.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("F4F29211-0EB9-4913-A995-41FC244FC563")> Public Interface IAlertManager
	Inherits IDisposable
    ''' <summary>
    ''' Alert_Active is the first member and so has value 0, which is also what an unset status
    ''' field holds.
    ''' </summary>
    <Guid("D5F04FB1-52C9-49F8-A7E3-9AA7A82085DD")> Enum enuAlertStatus
        Alert_Active
        Alert_Triggered
        Alert_Expired
    End Enum
    ''' <summary>
    ''' Negative members, from -9 to -1, are indicator, pattern and signal alerts, and positive
    ''' members are real-time quote fields. The positive values are assigned out of order, and 0 and
    ''' 13 to 15 are unused, so the sign alone separates the two families.
    ''' </summary>
    <Guid("BB32EBA0-5BF9-480E-B1FC-3141C737C35E")> Enum enuAlertType
        ' Indicators
        ALERT_IndicatorByGroup = -9
        ALERT_IndicatorAnySymbol = -8
        ALERT_Indicator = -7
        ALERT_NewPatternByGroup = -6
        ALERT_NewSignalByGroup = -5
        ALERT_NewPatternAnySymbol = -4
        ALERT_NewPattern = -3
        ALERT_NewSignalAnySymbol = -2
        ALERT_NewSignal = -1
        ' RT fields
        ALERT_rt52WeekHigh = 16
        ALERT_rt52WeekLow = 17
        ALERT_rtAsk = 7
        ALERT_rtAskSize = 12
        ALERT_rtBid = 6
        ALERT_rtBidSize = 11
        ALERT_rtHigh = 2
        ALERT_rtLast = 4
        ALERT_rtLow = 3
        ALERT_rtNet = 18
        ALERT_rtNetPct = 19
        ALERT_rtOpen = 1
        ALERT_rtOpenInt = 9
        ALERT_rtPrevClose = 5
        ALERT_rtTradeSize = 10
        ALERT_rtVolume = 8
    End Enum
#Region "*************** Sub and Functions ***************"
    ''' <summary>
    ''' AddRegularAlert, AddGroupAlert and AddTrendlineAlert hand the new alert ID back through the
    ''' ByRef nAlertID.
    ''' </summary>
    Function AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByVal bChart As Boolean, ByRef nAlertID As Integer) As Boolean
    ''' <summary>
    ''' The group's symbols arrive as four parallel arrays: entry i of asSymbol, asCountry,
    ''' asExchange and anSymbolType together name one symbol.
    ''' </summary>
    Function AddGroupAlert(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef nAlertID As Integer) As Boolean
    Sub AddTrendlineAlert(ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByRef nAlertID As Integer, ByRef nRTField As enuAlertType)
    Function AddTrendlineAlertEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreationDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByRef bPriceAbove As Boolean) As Integer
    Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As INSSymbol)
    ''' <summary>
    ''' nNumBands and the ByRef nAlertBand and bPriceAbove appear both here and in
    ''' AddTrendlineAlertEx, so both calls hand back band and side results in the same form.
    ''' </summary>
    Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean)
    Sub UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single)
    Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub ViewAlerts()
    Sub HideAlerts()
    Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)
#End Region

End Interface
