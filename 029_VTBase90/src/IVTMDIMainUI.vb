''' <summary>
''' Lets code that holds only this interface drive a main window: show and close it, open and close
''' child forms as IWindowInfo objects, set menu, timer and text-box state through plain properties,
''' and move, size and scale it. The Guid attribute fixes its COM identity, which COM clients rely
''' on.
''' </summary>
<Guid("3478CFEC-5ABE-4627-956A-082B4E4E0EAD")> _
Public Interface IVTMDIMainUI
    Sub Show()
    Sub CloseMe()
    Sub CloseAllFloatingCharts()
    ''' <summary>
    ''' CloseForm takes the same IWindowInfo type this returns, so a caller keeps the returned
    ''' object to close that form later.
    ''' </summary>
    Function CreateDirectXForm(ByVal nWindowID As Short, ByVal sTitle As String) As IWindowInfo
    Sub CloseForm(ByVal oFrm As IWindowInfo)
    Sub KillTheApp()
    Function GetIWindowInfo() As IWindowInfo
    Sub Refresh()
    Sub UpdateRecentFileList(ByVal sProfilePath As String)
    ''' <summary>
    ''' All six parameters are Booleans, so swapping two still compiles; callers must follow the
    ''' parameter order.
    ''' </summary>
    Sub UpdateMenuStatus(ByVal bGeometryServer As Boolean, ByVal bFulcrum As Boolean, ByVal bNClub As Boolean, ByVal bMoneyZone As Boolean, ByVal bTradeThrottle As Boolean, ByVal bTradeScope As Boolean)
    Sub InitializeManuals()
    Sub InitializeSymbolLists(ByVal bLanraFenInitialized As Boolean)
    Sub InitializeProfileList()
    ''' <summary>
    ''' The array is passed ByRef, so the implementation may replace the caller's array and not only
    ''' its items; SetEnabledTimeframes below works the same way.
    ''' </summary>
    Sub InitializeTestMenus(ByRef asProgIDs() As String)
    Sub EnableTimers(ByVal bEnable As Boolean)
    Sub EnableMenus(ByVal bEnable As Boolean, ByVal bPro As Boolean, ByVal bEliteTrader As Boolean)
    Sub EnableMenusForLabmode(ByVal bEnable As Boolean)
    Sub SetProfileCaption(ByVal sProfile As String, ByVal sProfilePath As String, ByVal bOpen As Boolean)
    Sub PlayWAVFile(ByVal sPath As String)
    Sub StopWAVFile()
    ''' <summary>
    ''' WindowState is a plain Integer, so the caller and the implementation must agree on its
    ''' codes.
    ''' </summary>
    Property WindowState() As Integer
    Property Caption() As String
    Sub Move(ByVal fX As Single, ByVal fY As Single)
    Sub Size(ByVal fWidth As Single, ByVal fHeight As Single)
    ReadOnly Property ScaleLeft() As Single
    ReadOnly Property ScaleTop() As Single
    ReadOnly Property ScaleWidth() As Single
    ReadOnly Property ScaleHeight() As Single
    ''' <summary>
    ''' The from and to scales are Short codes that the implementation defines; ScaleY takes the
    ''' same codes for the vertical axis.
    ''' </summary>
    Function ScaleX(ByVal fX As Single, ByVal nFromScale As Short, ByVal nToScale As Short) As Single
    Function ScaleY(ByVal fY As Single, ByVal nFromScale As Short, ByVal nToScale As Short) As Single
    Sub txtSymbolKeyPress(ByVal nKey As Short)
    Sub txtSymbolMove(ByVal fX As Single, ByVal fY As Single)
    Sub txtSymbolSize(ByVal fWidth As Single, ByVal fHeight As Single)
    Sub SetEnabledTimeframes(ByRef asTimeframesCaption() As String)
    ''' <summary>
    ''' These mnu, txtSymbol and tmr properties expose the state of single controls as plain values,
    ''' so callers need no reference to the controls.
    ''' </summary>
    Property mnuTestVisible() As Boolean
    Property mnuFileImportDataVisible() As Boolean
    Property mnuViewBrokerageChecked() As Boolean
    Property mnuViewPositionsChecked() As Boolean
    Property mnuViewTradeThrottleVisible() As Boolean
    Property mnuToolsInitializeDatafeedCaption() As String
    Property mnuViewChartsChecked() As Boolean
    Property mnuViewListChecked() As Boolean
    Property mnuViewList2Checked() As Boolean
    Property mnuViewPlaybackFeatureChecked() As Boolean
    Property mnuViewPatternsFeatureChecked() As Boolean
    Property mnuTestLocaleResetToEnglishChecked() As Boolean
    Property mnuTestLocaleSetToInternationalChecked() As Boolean
    Property txtSymbolText() As String
    Property txtSymbolEnabled() As Boolean
    Property txtSymbolVisible() As Boolean
    Property txtSymbolBackColor() As Integer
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
