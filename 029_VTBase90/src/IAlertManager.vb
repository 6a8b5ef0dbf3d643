' Creates, edits, updates, removes, shows, hides and imports alerts. Creation hands back the new
' alert's ID, either through a ByRef argument or as the return value, and that ID is what every
' later edit, update or removal takes. Through IDisposable the manager also has a Dispose call for
' its owner.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices

<Guid("70D70F40-BBB4-4BBB-A055-AF4A07F2B511")> Public Interface IAlertManager
	Inherits IDisposable

    ''' <summary>
    ''' Alert_Active is 0, so a freshly declared status variable reads as active until it is set
    ''' otherwise.
    ''' </summary>
    <Guid("8DB8AF6C-BF28-4506-A1A4-AFD25F315F8D")> Enum enuAlertStatus
        Alert_Active = 0
        Alert_Triggered = 1
        Alert_Expired = 2
    End Enum

    ''' <summary>
    ''' The enum splits by sign: -1 to -4 are signal and pattern alerts and the positive values are
    ''' real-time fields. 0 and 13 to 15 are not members, so a zero-initialized variable holds no
    ''' valid type.
    ''' </summary>
    <Guid("2CE2241F-5F1E-47A2-BC46-EE60FFD6582B")> Enum enuAlertType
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

    ''' <summary>
    ''' Success comes back as the Boolean and the new ID through nAlertID.
    ''' </summary>
    Function AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByRef nAlertID As Integer) As Boolean
    Sub AddTrendlineAlert(ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity,
        ByVal nCompression As Short, ByVal dCreateDate As Date, ByVal dX1 As Date,
        ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single,
        ByRef nAlertID As Integer, ByRef nRTField As enuAlertType)
    ''' <summary>
    ''' Unlike AddTrendlineAlert, this form takes the symbol as separate strings and a type instead
    ''' of an INSSymbol. It returns an Integer and also reports nAlertBand and bPriceAbove through
    ''' ByRef arguments.
    ''' </summary>
    Function AddTrendlineAlertEx(ByVal sSymbol As String,
        ByVal sCountry As String, ByVal sExchange As String,
        ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity,
        ByVal nCompression As Short, ByVal dCreationDate As Date, ByVal dX1 As Date,
        ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single,
        ByVal nNumBands As Short, ByRef nAlertBand As Short,
        ByRef bPriceAbove As Boolean) As Integer
    Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As INSSymbol)
    Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single,
        ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short,
        ByRef nAlertBand As Short, ByVal bAutoPriceCalc As Boolean,
        ByRef bPriceAbove As Boolean)
    Sub UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single,
        ByVal dX2 As Date, ByVal fY2 As Single)
    Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub ViewAlerts()
    Sub HideAlerts()
    Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)
End Interface
