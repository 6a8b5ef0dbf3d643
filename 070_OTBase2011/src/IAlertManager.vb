' Declares how alerts are created, changed, removed, listed and imported. Regular and trendline
' alerts are added from an INSSymbol, while AddTrendlineAlertEx takes the symbol as separate
' strings plus a symbol type. The new alert's ID comes back through a ByRef argument or the return
' value, and the edit, update and removal calls all take that ID. The manager is IDisposable, so
' its owner releases it with Dispose.
Option Strict Off
Option Explicit On 

Imports System

<System.Runtime.InteropServices.Guid("37DDB666-A394-4B9E-9B4E-C262E4F1FDE8")> _
Public Interface IAlertManager

    Inherits IDisposable

#Region " enuAlertType "

    <System.Runtime.InteropServices.Guid("A7EFA9BE-DDB6-48CB-B701-ECD79C9057BE")> _
    Enum enuAlertType

        ''' <summary>
        ''' Signal and pattern alerts take negative values and real-time field alerts positive ones,
        ''' so the sign alone separates the two groups; the positive values skip 13 to 15, so
        ''' ALERT_rt52WeekHigh is 16, not 13.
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

#End Region 'enuAlertType

#Region " enuAlertStatus "

    <System.Runtime.InteropServices.Guid("E470C4A4-2F95-4E67-8C85-58C41461777D")> _
    Enum enuAlertStatus

        ''' <summary>
        ''' With no explicit values, Alert_Active is 0, Alert_Triggered 1 and Alert_Expired 2, so a
        ''' status of 0 reads as active.
        ''' </summary>
        Alert_Active

        Alert_Triggered

        Alert_Expired

    End Enum

#End Region 'enuAlertStatus

#Region " Methods "

    Function AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByRef nAlertID As Integer) As Boolean

    Sub AddTrendlineAlert(ByVal oSymbol As INSSymbol, _
     ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short, _
     ByVal dCreateDate As Date, _
     ByVal dX1 As Date, _
     ByVal fY1 As Single, _
     ByVal dX2 As Date, _
     ByVal fY2 As Single, _
     ByRef nAlertID As Integer, _
     ByRef nRTField As enuAlertType)

    ''' <summary>
    ''' Unlike AddTrendlineAlert, this returns the alert ID as its result and, given nNumBands,
    ''' fills nAlertBand and bPriceAbove by reference.
    ''' </summary>
    Function AddTrendlineAlertEx(ByVal sSymbol As String, _
     ByVal sCountry As String, _
     ByVal sExchange As String, _
     ByVal nSymbolType As enuSymbolType, _
     ByVal nPeriodicity As enuPeriodicity, _
     ByVal nCompression As Short, _
     ByVal dCreationDate As Date, _
     ByVal dX1 As Date, _
     ByVal fY1 As Single, _
     ByVal dX2 As Date, _
     ByVal fY2 As Single, _
     ByVal nNumBands As Short, _
     ByRef nAlertBand As Short, _
     ByRef bPriceAbove As Boolean) As Integer

    Sub EditAlert(ByVal nAlertID As Integer, _
     ByRef nRTField As enuAlertType, _
     ByVal oSymbol As INSSymbol)

    Sub EditTrendlineAlert(ByVal nAlertID As Integer, _
     ByVal dX1 As Date, _
     ByVal fY1 As Single, _
     ByVal dX2 As Date, _
     ByVal fY2 As Single, _
     ByVal nNumBands As Short, _
     ByRef nAlertBand As Short, _
     ByVal bAutoPriceCalc As Boolean, _
     ByRef bPriceAbove As Boolean)

    Sub UpdateAlert(ByVal nAlertID As Integer, _
     ByVal dX1 As Date, _
     ByVal fY1 As Single, _
     ByVal dX2 As Date, _
     ByVal fY2 As Single)

    Sub RemoveAlert(ByVal nAlertID As Integer, _
     ByVal bRemoveChart As Boolean)

    Sub ViewAlerts()

    Sub ImportAlerts(ByVal sPortfolioDBPath As String, _
     ByVal sOTDBPath As String)

#End Region 'Methods

End Interface
