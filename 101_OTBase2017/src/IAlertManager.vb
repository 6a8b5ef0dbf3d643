' Declares the disposable, COM-visible service that adds, edits, updates and removes alerts, each
' identified by an integer ID. Most add methods hand the ID back through a ByRef nAlertID, which
' later Edit, Update and Remove calls take. AddTrendlineAlertEx has no nAlertID parameter and
' returns an Integer instead. The nested enums give alert status and alert kinds.
Option Strict On
Imports System.Runtime.InteropServices

<Guid("1B96A0F8-5FA8-45F1-A698-6346A61483F0")> _
Public Interface IAlertManager
    Inherits IDisposable

#Region " Methods "
    Function AddRegularAlert(ByVal oSymbol As INSSymbol, ByVal fPrice As Single, ByVal bChart As Boolean, ByRef nAlertID As Integer) As Boolean
    ''' <summary>
    ''' A group alert receives its symbols as four separate ByRef arrays, one for each symbol
    ''' attribute, rather than as INSSymbol objects.
    ''' </summary>
    Function AddGroupAlert(ByVal sGroup As String, ByRef asSymbol() As String, ByRef asCountry() As String, ByRef asExchange() As String, ByRef anSymbolType() As enuSymbolType, ByRef nAlertID As Integer) As Boolean
    Sub AddTrendlineAlert(ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByRef nAlertID As Integer, ByRef nRTField As enuAlertType)
    ''' <summary>
    ''' nAlertBand and bPriceAbove are ByRef, so the implementation can write results back to the
    ''' caller, while nNumBands is input only.
    ''' </summary>
    Function AddTrendlineAlertEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal dCreationDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByRef bPriceAbove As Boolean) As Integer

    Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As INSSymbol)
    Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean)
    Sub UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single)
    Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub ViewAlerts()
    Sub HideAlerts()
    Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)
#End Region

#Region " Enums and Types "

    ''' <summary>
    ''' The members take implicit values 0, 1 and 2 in declared order, so Alert_Active is the value
    ''' of an uninitialized status.
    ''' </summary>
    <Guid("127759AD-420E-4C6A-B7E7-00BDF8D053ED")> _
    Enum enuAlertStatus
        Alert_Active
        Alert_Triggered
        Alert_Expired
    End Enum

    ''' <summary>
    ''' Negative values mark signal, pattern and indicator alerts, and positive values 1 to 19 name
    ''' real-time quote fields. The positive members are not declared in numeric order, and 13, 14
    ''' and 15 have no member.
    ''' </summary>
    <Guid("BD5A1EFC-21CC-4FD0-BC9B-6AF267103FB0")> _
    Enum enuAlertType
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
#End Region
End Interface
