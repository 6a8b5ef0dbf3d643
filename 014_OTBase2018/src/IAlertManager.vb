' Declares a COM-visible contract for managing price alerts, released through IDisposable. Alerts
' are created for one symbol, a group of symbols or a trendline. They are later edited, updated or
' removed by the integer alert id, which AddRegularAlert, AddGroupAlert and AddTrendlineAlert
' write back through ByRef. The nested enums classify what an alert watches and its lifecycle
' state.
Imports System.Runtime.InteropServices

''' <summary>
''' The Guid attribute fixes the interface's COM identifier, so changing it breaks COM clients
''' already bound to that identifier.
''' </summary>
<Guid("070D7C0D-513A-408B-B568-D083B1E48BFA")>
Public Interface IAlertManager
    Inherits IDisposable

    ''' <summary>
    ''' nAlertID is ByRef, so the callee can write the alert id back into the caller's variable.
    ''' </summary>
    Function AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByVal bChart As Boolean, ByRef nAlertID As Integer) As Boolean
    ''' <summary>
    ''' The four arrays are parallel: index i of asSymbol, asCountry, asExchange and anSymbolType
    ''' describes one symbol, so they must be equal in length.
    ''' </summary>
    Function AddGroupAlert(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef nAlertID As Integer) As Boolean
    ''' <summary>
    ''' Unlike AddTrendlineAlertEx, this Sub reports only through the ByRef nAlertID and nRTField.
    ''' </summary>
    Sub AddTrendlineAlert(ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As DateTime, ByVal dX1 As DateTime, ByVal fY1 As Single, ByVal dX2 As DateTime, ByVal fY2 As Single, ByRef nAlertID As Integer, ByRef nRTField As enuAlertType)
    ''' <summary>
    ''' Takes the symbol as separate symbol, country, exchange and type values instead of an
    ''' INSSymbol, and gives its result as an Integer return value rather than through a ByRef
    ''' nAlertID.
    ''' </summary>
    Function AddTrendlineAlertEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreationDate As DateTime, ByVal dX1 As DateTime, ByVal fY1 As Single, ByVal dX2 As DateTime, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByRef bPriceAbove As Boolean) As Integer
    Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As INSSymbol)
    Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As DateTime, ByVal fY1 As Single, ByVal dX2 As DateTime, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean)
    Sub UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As DateTime, ByVal fY1 As Single, ByVal dX2 As DateTime, ByVal fY2 As Single)
    Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub ViewAlerts()

    Sub HideAlerts()
    Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)

    <Guid("4A251074-3465-49D6-AEE3-16B1748ED56A")>
    Enum enuAlertType
        ''' <summary>
        ''' Negative values mark signal, pattern and indicator alerts, and positive values name
        ''' real-time quote fields. The positive ones are declared out of numeric order, so
        ''' ALERT_rtAsk is 7 even though it is not seventh in the list.
        ''' </summary>
        ALERT_IndicatorByGroup = -9
        ALERT_IndicatorAnySymbol = -8
        ALERT_Indicator = -7
        ALERT_NewPatternByGroup = -6
        ALERT_NewSignalByGroup = -5
        ALERT_NewPatternAnySymbol = -4
        ALERT_NewPattern = -3
        ALERT_NewSignalAnySymbol = -2
        ALERT_NewSignal = -1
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

    <Guid("189B0BA8-4305-466D-B7B9-DB51EE0E8A9D")>
    Enum enuAlertStatus
        ''' <summary>
        ''' With no explicit values these take 0, 1 and 2 in declaration order, so reordering them
        ''' changes their numeric values.
        ''' </summary>
        Alert_Active
        Alert_Triggered
        Alert_Expired
    End Enum

End Interface
