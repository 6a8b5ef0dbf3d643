' Creates, edits, removes and displays alerts, returning each new alert's ID to the caller through
' a ByRef argument. The enums declared here give the real-time field an alert watches and its
' status, and IAlert uses both. It inherits IDisposable, so holders should call Dispose when they
' are done with it.
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("3F3ACEBD-A541-4AFE-8A24-CFB70462F6C1")> _
Public Interface IAlertManager
    Inherits IDisposable

    '
    '   Real Time Fields a user can set an alert for
    <Guid("135FF084-4F5D-4735-BB8E-D60167DA401C")>
    Enum enuAlertType
        ''' <summary>
        ''' Positive codes name real-time quote fields, with 13 to 15 left unused. The negative
        ''' codes -1 to -9 name indicator, pattern and signal alerts.
        ''' </summary>
        ALERT_rtOpen = 1
        ALERT_rtHigh = 2
        ALERT_rtLow = 3
        ALERT_rtLast = 4
        ALERT_rtPrevClose = 5
        ALERT_rtBid = 6
        ALERT_rtAsk = 7
        ALERT_rtVolume = 8
        ALERT_rtOpenInt = 9
        ALERT_rtTradeSize = 10
        ALERT_rtBidSize = 11
        ALERT_rtAskSize = 12
        ALERT_rt52WeekHigh = 16
        ALERT_rt52WeekLow = 17
        ALERT_rtNet = 18
        ALERT_rtNetPct = 19
        ALERT_Indicator = -7
        ALERT_IndicatorAnySymbol = -8
        ALERT_IndicatorByGroup = -9
        ALERT_NewPatternByGroup = -6
        ALERT_NewSignalByGroup = -5
        ALERT_NewPatternAnySymbol = -4
        ALERT_NewPattern = -3
        ALERT_NewSignalAnySymbol = -2
        ALERT_NewSignal = -1
    End Enum

    '
    '   Alert Status Types
    <Guid("E0FA9560-9B47-4CDF-8A7A-412F21B3AC4F")> _
    Enum enuAlertStatus
        ''' <summary>
        ''' These members have no explicit values, so they are 0, 1 and 2 in declaration order;
        ''' reordering them changes their numbers.
        ''' </summary>
        Alert_Active
        Alert_Triggered
        Alert_Expired
    End Enum

    '
    '   Methods
    Function AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByVal bChart As Boolean, ByRef nAlertID As Integer) As Boolean
    ''' <summary>
    ''' The group's symbols arrive as separate ByRef arrays for symbol, country, exchange and symbol
    ''' type.
    ''' </summary>
    Function AddGroupAlert(sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef nAlertID As Integer) As Boolean
    Sub AddTrendlineAlert(ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByRef nAlertID As Integer, ByRef nRTField As enuAlertType)
    ''' <summary>
    ''' Unlike AddTrendlineAlert, this variant takes the symbol as separate strings and returns an
    ''' Integer. The band and above-or-below results come back ByRef.
    ''' </summary>
    Function AddTrendlineAlertEx(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType, nPeriodicity As enuPeriodicity, nCompression As Short, dCreationDate As Date, dX1 As Date, fY1 As Single, dX2 As Date, fY2 As Single, nNumBands As Short, ByRef nAlertBand As Short, ByRef bPriceAbove As Boolean) As Integer
    Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As INSSymbol)
    Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean)
    Sub UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single)

    Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)

    Sub ViewAlerts()
    Sub HideAlerts()

    Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)

End Interface
