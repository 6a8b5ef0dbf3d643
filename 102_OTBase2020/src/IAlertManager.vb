' Creates, edits, updates and removes alerts, shows or hides the alert list, and imports alerts
' from two database paths. It also declares the status and type enums that IAlert uses. Three of
' the four add methods return an identifier through ByRef nAlertID, which is the kind of value the
' edit, update and remove methods take. The manager is disposable.
Option Explicit On
Option Strict On


<System.Runtime.InteropServices.Guid("6B975A64-5E54-4349-A350-290D8F2D39D4")> Public Interface IAlertManager
    Inherits IDisposable

    ''' <summary>
    ''' Alert_Active is 0, so a status field that was never set reads as active.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("25CF73D6-7997-4E77-8D30-E8BF2AB7B2AA")> Enum enuAlertStatus
        Alert_Active
        Alert_Triggered
        Alert_Expired
    End Enum
    ''' <summary>
    ''' Negative values name signal, pattern and indicator alerts, and the rt-prefixed values are
    ''' positive. Every value is explicit and the members are not in numeric order; for example,
    ''' ALERT_NewPattern = -3 comes before ALERT_NewSignalAnySymbol = -2. Any new member needs its
    ''' own unused number.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("75A7C994-8685-4768-B1A6-48303715B66F")> Enum enuAlertType

        ALERT_NewSignal = -1
        ALERT_NewPattern = -3
        ALERT_NewSignalAnySymbol = -2
        ALERT_NewPatternAnySymbol = -4
        ALERT_NewSignalByGroup = -5
        ALERT_NewPatternByGroup = -6
        ALERT_Indicator = -7
        ALERT_IndicatorAnySymbol = -8
        ALERT_IndicatorByGroup = -9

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

    Function AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByVal bChart As Boolean, ByRef nAlertID As Integer) As Boolean
    Function AddGroupAlert(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef nAlertID As Integer) As Boolean
    Sub AddTrendlineAlert(ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByRef nAlertID As Integer, ByRef nRTField As enuAlertType)
    ''' <summary>
    ''' Unlike AddTrendlineAlert, this takes the symbol as separate strings plus an enum and returns
    ''' an Integer. It also hands nAlertBand and bPriceAbove back by reference.
    ''' </summary>
    Function AddTrendlineAlertEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreationDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByRef bPriceAbove As Boolean) As Integer

    Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As INSSymbol)
    Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean)
    Sub UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single)
    Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub ViewAlerts()
    Sub HideAlerts()


    Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)

End Interface
