' Declares how alerts are created, edited, updated, removed, shown, hidden and imported, along
' with the type and status codes that alerts carry. The add methods pass the new alert's ID back
' through a ByRef parameter. Edit, Update and Remove then take that ID to find the alert again.
' Because the interface inherits IDisposable, an implementation can be used in a Using block and
' released with Dispose.
Imports System.Runtime.InteropServices

<GuidAttribute("2455E042-8767-4317-AAB8-D83516B35CFA")> _
Public Interface IAlertManager
    Inherits IDisposable

#Region "Enumerations"

    <GuidAttribute("FA807E00-0DF5-46B7-AF7D-41AC9C7B4A4A")> _
    Enum enuAlertType
        'Indicator Alert Types
        ALERT_IndicatorByGroup = -9
        ALERT_IndicatorAnySymbol = -8
        ALERT_Indicator = -7
        'Signal/Pattern Alert Types
        ALERT_NewPatternByGroup = -6
        ALERT_NewSignalByGroup = -5
        ALERT_NewPatternAnySymbol = -4
        ALERT_NewPattern = -3
        ALERT_NewSignalAnySymbol = -2
        ALERT_NewSignal = -1
        'RealTime Alert Fields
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

    <GuidAttribute("9B12D0F8-EFAC-47FD-9811-74FC7B96C642")> _
    Enum enuAlertStatus
        ''' <summary>
        ''' Numbering starts at 0, so a status that was never assigned reads as Alert_Active.
        ''' </summary>
        Alert_Active = 0
        Alert_Triggered = 1
        Alert_Expired = 2
    End Enum

#End Region

#Region "Properties and Methods"

    ''' <summary>
    ''' nAlertID is ByRef, so the implementation can return the new alert's ID there alongside the
    ''' Boolean result.
    ''' </summary>
    Function AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByVal bChart As Boolean, ByRef nAlertID As Integer) As Boolean
    Function AddGroupAlert(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef nAlertID As Integer) As Boolean
    Sub AddTrendlineAlert(ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByRef nAlertID As Integer, ByRef nRTField As enuAlertType)
    ''' <summary>
    ''' Unlike AddTrendlineAlert, this takes the symbol as separate strings and returns an Integer.
    ''' nAlertBand and bPriceAbove are ByRef, so values can come back to the caller.
    ''' </summary>
    Function AddTrendlineAlertEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dCreationDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByRef bPriceAbove As Boolean) As Integer
    Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As INSSymbol)
    Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean)
    Sub UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single)
    Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub ViewAlerts()
    Sub HideAlerts()
    Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)

#End Region

End Interface
