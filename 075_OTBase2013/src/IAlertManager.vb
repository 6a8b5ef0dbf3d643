' Declares the disposable contract for creating, editing and removing alerts, each known by an
' Integer alert ID. Adding a regular or trendline alert hands the new ID back, either through a
' ByRef argument or as the return value. That ID is the key that EditAlert, EditTrendlineAlert,
' UpdateAlert and RemoveAlert take. enuAlertType names the field or event an alert watches, and
' enuAlertStatus gives its state.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

'------------------------------------------------------------------------
<Guid("2AF3E134-1200-4399-807B-0C061EEF9598")> Public Interface IAlertManager

    Inherits System.IDisposable

    '------------------------------------------------------------------------
    '   Enumerations
    '------------------------------------------------------------------------

    <Guid("1691DCC5-332C-4F6C-B9EE-F87F1EC18DD4")> Enum enuAlertType
        ''' <summary>
        ''' The positive quote-field codes skip 13 to 15, so code that stores or loops over these
        ''' numbers must not treat them as one continuous range.
        ''' </summary>
        ALERT_rtOpen = 1                            ' 1 = Open price
        ALERT_rtHigh = 2                            ' 2 = High price
        ALERT_rtLow = 3                             ' 3 = Low price
        ALERT_rtLast = 4                            ' 4 = Last price
        ALERT_rtPrevClose = 5                       ' 5 = Previous Close
        ALERT_rtBid = 6
        ALERT_rtAsk = 7
        ALERT_rtVolume = 8                          ' 8 = Volume
        ALERT_rtOpenInt = 9                         ' 9 = Open Interest value
        ALERT_rtTradeSize = 10                      ' 10 = Last trade size
        ALERT_rtBidSize = 11                        ' 11 = Bid size
        ALERT_rtAskSize = 12                        ' 12 = Ask size
        ALERT_rt52WeekHigh = 16                     ' 16 = 52 week high
        ALERT_rt52WeekLow = 17                      ' 17 = 52 week low
        ALERT_rtNet = 18                            ' 18 = Net change
        ALERT_rtNetPct = 19                         ' 19 = Net percent change

        'NOTE: OTBASE Numbers start at -1 (signal) and go down from there
        ALERT_NewSignal = -1
        ALERT_NewSignalAnySymbol = -2
        ALERT_NewPattern = -3
        ALERT_NewPatternAnySymbol = -4
    End Enum

    ''' <summary>
    ''' No explicit values are given, so the members take 0, 1 and 2 in declaration order;
    ''' reordering them would change any stored status numbers.
    ''' </summary>
    <Guid("86DA525B-6169-490F-95F4-655514AB86CD")> Enum enuAlertStatus
        Alert_Active
        Alert_Triggered
        Alert_Expired
    End Enum

    '------------------------------------------------------------------------
    '   Functions

    'Delcaration for ABigEar class
    Function AddRegularAlert(ByVal oSymbol As OTBase2013.INSSymbol, ByVal fPrice As Single, ByRef nAlertID As Integer) As Boolean
    ''' <summary>
    ''' Both the new alert ID and the watched field come back through ByRef arguments instead of a
    ''' return value.
    ''' </summary>
    Sub AddTrendlineAlert(ByVal oSymbol As OTBase2013.INSSymbol, ByVal nPeriodicity As OTBase2013.enuPeriodicity, ByVal nCompression As Short, ByVal dCreateDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByRef nAlertID As Integer, ByRef nRTField As enuAlertType)

    ''' <summary>
    ''' Unlike AddTrendlineAlert, this takes the symbol as separate string and type fields and
    ''' returns the ID as an Integer. The band and the above or below side come back through ByRef
    ''' arguments.
    ''' </summary>
    Function AddTrendlineAlertEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
                                    ByVal nSymbolType As OTBase2013.enuSymbolType, _
                                     ByVal nPeriodicity As OTBase2013.enuPeriodicity, _
                                     ByVal nCompression As Short, _
                                     ByVal dCreationDate As Date, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, _
                                     ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByRef bPriceAbove As Boolean) As Integer

    Sub EditAlert(ByVal nAlertID As Integer, ByRef nRTField As enuAlertType, ByVal oSymbol As OTBase2013.INSSymbol)
    Sub EditTrendlineAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single, ByVal nNumBands As Short, ByRef nAlertBand As Short, ByVal bAutoPriceCalc As Boolean, ByRef bPriceAbove As Boolean)
    Sub UpdateAlert(ByVal nAlertID As Integer, ByVal dX1 As Date, ByVal fY1 As Single, ByVal dX2 As Date, ByVal fY2 As Single)

    Sub RemoveAlert(ByVal nAlertID As Integer, ByVal bRemoveChart As Boolean)
    Sub ViewAlerts()

    Sub HideAlerts()

    Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)

End Interface
