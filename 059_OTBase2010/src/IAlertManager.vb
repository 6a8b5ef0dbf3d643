' Manages alerts: regular price alerts built from an INSSymbol, trendline alerts defined by two
' dated price points, edits, updates, removal, a viewer, and import from two database paths.
' AddRegularAlert and AddTrendlineAlert pass the new ID back through a ByRef argument. EditAlert,
' UpdateAlert and RemoveAlert take an alert ID. Because the interface inherits IDisposable,
' holders dispose it when finished.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("32D1C7AB-CADC-4FF6-8B14-3FF14D2B3839")> _
Public Interface IAlertManager
    Inherits System.IDisposable

    <Guid("22D6ACCA-9055-47AD-8692-CB1DCC507FA2")> _
    Enum enuAlertType
        ''' <summary>
        ''' Negative members name signal and pattern alerts and positive members name real-time
        ''' quote fields; 0 and the values 13 to 15 are not used.
        ''' </summary>
        ALERT_NewPatternAnySymbol = -4
        ALERT_NewPattern = -3
        ALERT_NewSignalAnySymbol = -2
        ALERT_NewSignal = -1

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
    End Enum

    <Guid("764D5D89-B04F-4C9A-8EDA-DA4226B928FC")> _
    Enum enuAlertStatus
        ''' <summary>
        ''' Alert_Active is 0, so a status left at its default reads as active.
        ''' </summary>
        Alert_Active = 0
        Alert_Triggered = 1
        Alert_Expired = 2
    End Enum

    Function AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByRef nAlertID As Integer) As Boolean

    Sub AddTrendlineAlert(ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, _
        ByVal nCompression As Short, _
        ByVal dCreateDate As Date, _
        ByVal dX1 As Date, ByVal fY1 As Single, _
        ByVal dX2 As Date, ByVal fY2 As Single, _
        ByRef nAlertID As Integer, ByRef nRTField As enuAlertType)

    ''' <summary>
    ''' Unlike AddTrendlineAlert, this overload takes the symbol as four separate keys and an
    ''' nNumBands count, returns an Integer, and passes nAlertBand and bPriceAbove back ByRef.
    ''' </summary>
    Function AddTrendlineAlertEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
        ByVal nSymbolType As enuSymbolType, _
        ByVal nPeriodicity As enuPeriodicity, _
        ByVal nCompression As Short, _
        ByVal dCreationDate As Date, _
        ByVal dX1 As Date, ByVal fY1 As Single, _
        ByVal dX2 As Date, ByVal fY2 As Single, _
        ByVal nNumBands As Short, _
        ByRef nAlertBand As System.Int16, ByRef bPriceAbove As Boolean) As Integer

    Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As INSSymbol)

    Sub EditTrendlineAlert(ByVal nAlertID As Integer, _
        ByVal dX1 As Date, ByVal fY1 As Single, _
        ByVal dX2 As Date, ByVal fY2 As Single, _
        ByVal nNumBands As Short, _
        ByRef nAlertBand As Short, _
        ByVal bAutoPriceCalc As Boolean, _
        ByRef bPriceAbove As Boolean)

    Sub UpdateAlert(ByVal nAlertID As Integer, _
        ByVal dX1 As Date, ByVal fY1 As Single, _
        ByVal dX2 As Date, ByVal fY2 As Single)
    Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub ViewAlerts()
    Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)

End Interface
