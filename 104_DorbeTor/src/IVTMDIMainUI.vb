' Declares what the main form exposes back to the application object: showing and closing it,
' creating and closing child windows described by IWindowInfo, menu and timer state, the symbol
' text box, sound playback and scale conversion. The property block mirrors single menu items, the
' symbol box and the timers, so the application can read or set each one through this interface.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("D5A5ECD4-8ED3-46A3-94A1-3A6EA337A470")> Public Interface IVTMDIMainUI
  Sub Show()
  Sub CloseMe()
  Sub CloseAllFloatingCharts()

  ''' <summary>
  ''' The returned IWindowInfo is what CloseForm takes back later, so a caller must keep it to close
  ''' that window.
  ''' </summary>
  Function CreateDirectXForm(ByVal nWindowID As Short, ByVal sTitle As String) As IWindowInfo
  Sub CloseForm(ByVal oFrm As IWindowInfo)

  Sub KillTheApp()
  Function GetIWindowInfo() As IWindowInfo
  Sub Refresh()
  Sub UpdateRecentFileList(ByVal sProfilePath As String)
    ''' <summary>
    ''' The fifteen feature flags are positional Booleans, so adding or reordering one changes the
    ''' call for every implementer and caller.
    ''' </summary>
    Sub UpdateMenuStatus(ByVal bGeometryServer As Boolean, ByVal bFulcrum As Boolean, ByVal bNClub As Boolean, ByVal bMoneyZone As Boolean, ByVal bTradeThrottle As Boolean, ByVal bTradeScope As Boolean, ByVal bTradeKing As Boolean, ByVal bETFTrader As Boolean, ByVal bOptionModule As Boolean, ByVal bDynamicProfit As Boolean, ByVal bOmniFunds As Boolean, ByVal bTradeEqualizer As Boolean, ByVal bCPRM6 As Boolean, ByVal bDalrizaInternal As Boolean, ByVal bVT125 As Boolean)

  Sub InitializeManuals()
  Sub InitializeSymbolLists(ByVal bLanraFenInitialized As Boolean)
  Sub InitializeProfileList()
  ''' <summary>
  ''' The ProgID array is passed ByRef, so the callee receives the caller's array itself rather than
  ''' a copy.
  ''' </summary>
  Sub InitializeTestMenus(ByRef asProgIDs() As String)
  Sub EnableTimers(ByVal bEnable As Boolean)
  Sub EnableMenus(ByVal bEnable As Boolean, ByVal bPro As Boolean, ByVal bEliteTrader As Boolean)
  Sub EnableMenusForLabmode(ByVal bEnable As Boolean)
  Sub UpdateTradeViewUI()
  Sub UpdateTradeThrottleUI(ByVal bAutoEnabled As Boolean)
  Sub UpdateOmniFundsUI(ByRef asOmniFundsMethods() As String)
  Sub SelectOmniFundsForProfile()
  Sub SetProfileCaption(ByVal sProfile As String, ByVal sProfilePath As String, ByVal bOpen As Boolean, ByVal bVT125 As Boolean)

  Sub SetEnabledTimeframes(ByRef asTimeframesCaption() As String)

  Sub PlayWAVFile(ByVal sPath As String)
  Sub StopWAVFile()

  Property WindowState() As Integer
  Property Caption() As String
  Sub Move(ByVal fX As Single, ByVal fY As Single)
  Sub Size(ByVal fWidth As Single, ByVal fHeight As Single)

  ReadOnly Property ScaleLeft() As Single
  ReadOnly Property ScaleTop() As Single
  ReadOnly Property ScaleWidth() As Single
  ReadOnly Property ScaleHeight() As Single

  ''' <summary>
  ''' Each converts a single coordinate from one scale mode to another, with both modes given as
  ''' Short codes.
  ''' </summary>
  Function ScaleX(ByVal fX As Single, ByVal nFromScale As Short, ByVal nToScale As Short) As Single
  Function ScaleY(ByVal fY As Single, ByVal nFromScale As Short, ByVal nToScale As Short) As Single

  ''' <summary>
  ''' This version takes a Short key code, whereas IVTMDIMain.txtSymbolKeyPress receives the symbol
  ''' as a string.
  ''' </summary>
  Sub txtSymbolKeyPress(ByVal nKey As Short)
  Sub txtSymbolMove(ByVal fX As Single, ByVal fY As Single)
  Sub txtSymbolSize(ByVal fWidth As Single, ByVal fHeight As Single)

  'Properties
  Property mnuTestVisible() As Boolean
  Property mnuFileImportDataVisible() As Boolean

  Property mnuViewBrokerageChecked() As Boolean
  Property mnuViewPositionsChecked() As Boolean
  Property mnuViewTradeThrottleVisible() As Boolean
  Property mnuViewOmniFundsVisible() As Boolean

  Property mnuToolsInitializeDatafeedCaption() As String

  Property mnuViewChartsChecked() As Boolean
  Property mnuViewListChecked() As Boolean
  Property mnuViewList2Checked() As Boolean
  Property mnuViewPlaybackFeatureChecked() As Boolean
  Property mnuViewPatternsFeatureChecked() As Boolean
  Property mnuTestLocaleResetToEnglishChecked() As Boolean
  Property mnuTestLocaleSetToInternationalChecked() As Boolean
  Property mnuViewAllSessionsChecked() As Boolean

  Property txtSymbolText() As String
  Property txtSymbolEnabled() As Boolean
  Property txtSymbolVisible() As Boolean
  Property txtSymbolBackColor() As Integer

  ''' <summary>
  ''' Most of these switches pair with a tick handler on IVTMDIMain; tmrExitEnabled has no matching
  ''' handler there.
  ''' </summary>
  Property tmrProcessCmdsEnabled() As Boolean
  Property tmrRenderEnabled() As Boolean
  Property tmrEODUpdateEnabled() As Boolean
  Property tmrTestingEnabled() As Boolean
  Property tmrTestingTag() As String
  Property tmrTestingInterval() As Integer
  Property tmrAnimationEnabled() As Boolean
  Property tmrRenderInterval() As Integer
  Property tmrProcessSymbolEnabled() As Boolean
  Property tmrExitEnabled() As Boolean

End Interface
