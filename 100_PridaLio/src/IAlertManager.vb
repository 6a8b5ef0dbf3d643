' Describes the disposable service that creates, edits and removes alerts and shows, hides or
' imports them. Alerts come from AddRegularAlert for one symbol, AddGroupAlert for several, and
' AddTrendlineAlert or AddTrendlineAlertEx for trendlines; EditAlert, EditTrendlineAlert,
' UpdateAlert and RemoveAlert then take an nAlertID, which the first three creators hand back by
' reference. The status and alert-type enumerations that IAlert uses are nested here.
Option Explicit On

Imports System.Runtime.InteropServices
Imports dao

''' <summary>
''' Inheriting IDisposable means owners should call Dispose when finished with the manager.
''' </summary>
<Runtime.InteropServices.Guid("8882A6CC-5B35-42DF-B3B6-B3437ECA6393")>
Public Interface IAlertManager
  Inherits IDisposable
  Function AddRegularAlert(ByVal oSymbol As INSSymbol,
                           ByVal fPrice As Single,
                           ByVal bChart As Boolean,
                           ByRef nAlertID As Integer) As Boolean
  ''' <summary>
  ''' The four ByRef arrays describe the symbols one attribute at a time, so index i across
  ''' asSymbol, asCountry, asExchange and anSymbolType belongs to one symbol.
  ''' </summary>
  Function AddGroupAlert(ByVal sGroup As String,
                         ByRef asSymbol() As String,
                         ByRef asCountry() As String,
                         ByRef asExchange() As String,
                         ByRef anSymbolType() As enuSymbolType,
                         ByRef nAlertID As Integer) As Boolean
  Sub AddTrendlineAlert(ByVal oSymbol As INSSymbol,
                        ByVal nPeriodicity As enuPeriodicity,
                        ByVal nCompression As Int16,
                        ByVal dCreateDate As Date,
                        ByVal dX1 As Date,
                        ByVal fY1 As Single,
                        ByVal dX2 As Date,
                        ByVal fY2 As Single,
                        ByRef nAlertID As Integer,
                        ByRef nRTField As enuAlertType)

  ''' <summary>
  ''' Unlike AddTrendlineAlert, this variant names the symbol by its four parts, takes a band count,
  ''' returns an Integer, and reports nAlertBand and bPriceAbove by reference.
  ''' </summary>
  Function AddTrendlineAlertEx(ByVal sSymbol As String,
                               ByVal sCountry As String,
                               ByVal sExchange As String,
                               ByVal nSymbolType As enuSymbolType,
                               ByVal nPeriodicity As enuPeriodicity,
                               ByVal nCompression As Int16,
                               ByVal dCreationDate As Date,
                               ByVal dX1 As Date,
                               ByVal fY1 As Single,
                               ByVal dX2 As Date,
                               ByVal fY2 As Single,
                               ByVal nNumBands As Int16,
                               ByRef nAlertBand As Int16,
                               ByRef bPriceAbove As Boolean) As Integer

  Sub EditAlert(ByVal nAlertID As Integer,
                ByRef nRTField As enuAlertType,
                ByVal oSymbol As INSSymbol)

  ''' <summary>
  ''' Takes the same band and price-above outputs as AddTrendlineAlertEx, plus bAutoPriceCalc.
  ''' </summary>
  Sub EditTrendlineAlert(ByVal nAlertID As Integer,
                         ByVal dX1 As Date,
                         ByVal fY1 As Single,
                         ByVal dX2 As Date,
                         ByVal fY2 As Single,
                         ByVal nNumBands As Int16,
                         ByRef nAlertBand As Int16,
                         ByVal bAutoPriceCalc As Boolean,
                         ByRef bPriceAbove As Boolean)

  Sub UpdateAlert(ByVal nAlertID As Integer,
                  ByVal dX1 As Date,
                  ByVal fY1 As Single,
                  ByVal dX2 As Date,
                  ByVal fY2 As Single)

  Sub RemoveAlert(ByVal nAlertID As Integer,
                  ByVal bRemoveChart As Boolean)

  Sub ViewAlerts()

  Sub HideAlerts()
  Sub ImportAlerts(ByVal sPortfolioDBPath As String, ByVal sOTDBPath As String)
  <Guid("DF4573E3-F83C-461A-954A-F4E65737E08E")>
  Enum enuAlertStatus
    ''' <summary>
    ''' Alert_Active is 0, so a status field left at its default reads as active.
    ''' </summary>
    Alert_Active = 0
    Alert_Triggered = 1
    Alert_Expired = 2
  End Enum
  <Guid("E0066639-D0C7-4FA4-80C5-63771D384339")>
  Enum enuAlertType
    ''' <summary>
    ''' Negative values mark signal, pattern and indicator alerts and positive values real-time
    ''' fields; 0 and 13 to 15 are unassigned, so a default value matches no member.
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
End Interface
