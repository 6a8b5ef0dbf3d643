' Declares the contracts through which the charting surface, graph management, owner-drawn lists,
' background processes and real-time data parts of the program call each other; none of them
' carries an implementation. Integers act as handles throughout: one member returns an Integer
' scale, buffer, texture or symbol handle, and others take it back to draw, convert, request or
' close. Results often return through ByRef parameters next to a Boolean or other return value.
' Real-time data reaches the program through IOTRealTimeV2, which takes an IOTRealTimeClient in
' Advise; the client's members receive the same Integer symbol handle that OpenSymbol returns.
Option Strict Off
Option Explicit On

''' <summary>
''' The Guid attribute fixes the interface ID that COM sees, and COM clients built against that ID
''' no longer find the interface if it changes.
''' </summary>
<System.Runtime.InteropServices.Guid("B09A6A60-CB73-41D9-AA70-A4A3CCCF5930")> _
Public Interface IOTGraphManager
   'connect the plotter to the graphmanager
   Sub AddGraph(ByVal oGraph As IOTGraph, ByVal nChartZone As enuPCDChartZone)
   ''' <summary>
   ''' DeleteGraph takes its argument ByRef and typed as Object. An implementation may therefore
   ''' reassign the caller's variable, and any object compiles as the argument, not only an
   ''' IOTGraph.
   ''' </summary>
   Sub DeleteGraph(ByRef oGraph As Object)
   ''' <summary>
   ''' The returned IOTSystemPlotEx is the type that DeleteSystemPlot takes back and that
   ''' IOTPicture.RecalcChart receives as its caller plot. The periodicity and compression pair
   ''' shown here appears together in many members across the file.
   ''' </summary>
   Function CreateSystemPlot(ByVal oDP As IOTDP _
                           , ByVal nPeriodicity As enuPeriodicity _
                           , ByVal nCompression As Short _
                           , ByVal sCaption As String _
                           , ByVal sName As String _
                           , ByVal nPlotType As enuPlotType _
                           , ByVal sProgId As String _
                           , ByVal oChild As Object _
                           ) As SyveVan.IOTSystemPlotEx
   Sub DeleteSystemPlot(ByVal oSystemPlot As SyveVan.IOTSystemPlotEx)
   ReadOnly Property SelectedGraph() As SyveVan.IOTGraph
   ReadOnly Property OTPicture() As SyveVan.IOTPicture
   Property GraphMode() As enuPCDGraphMode
   ''' <summary>
   ''' KeyDown takes a Short key code, while IOTProcessCallback.frmFocusListCheckKeyDown takes
   ''' Integers for its key code and shift. Code that forwards a key from one to the other must
   ''' convert the values.
   ''' </summary>
   Function KeyDown( _
         ByVal nKeyCode As Short, _
         ByVal nShift As enuKeyMasks _
   ) As Boolean
   ''' <summary>
   ''' DoubleClick receives only the position, with no button or shift state, unlike the three mouse
   ''' button handlers below.
   ''' </summary>
   Function DoubleClick( _
         ByVal fX As Single, _
         ByVal fY As Single _
   ) As Boolean
   ''' <summary>
   ''' MouseDown, MouseMove and MouseUp have identical signatures, so a dispatcher can forward all
   ''' three the same way. Their Single coordinates are the same type that IOTPicture's device and
   ''' user conversions take.
   ''' </summary>
   Function MouseDown( _
         ByVal nButton As enuMouseButtons, _
         ByVal nShift As enuKeyMasks, _
         ByVal fX As Single, _
         ByVal fY As Single _
   ) As Boolean
   Function MouseMove( _
         ByVal nButton As enuMouseButtons, _
         ByVal nShift As enuKeyMasks, _
         ByVal fX As Single, _
         ByVal fY As Single _
   ) As Boolean
   Function MouseUp( _
         ByVal nButton As enuMouseButtons, _
         ByVal nShift As enuKeyMasks, _
         ByVal fX As Single, _
         ByVal fY As Single _
   ) As Boolean
End Interface

<System.Runtime.InteropServices.Guid("BB0E474B-4E61-4220-8D1D-1F12060AA44A")> _
Public Interface IOTListBoxOwnerDrawn
   ''' <summary>
   ''' Clear, BeginUpdate and EndUpdate take no arguments, so every change to the list's content
   ''' goes through the Add overloads.
   ''' </summary>
   Sub Clear()
   Sub BeginUpdate()
   Sub EndUpdate()
   ''' <summary>
   ''' Add is overloaded six ways, and the compiler chooses an overload by the count and types of
   ''' the arguments. The enuOwnerDrawn form adds a non-text row kind, while the others take one or
   ''' two strings.
   ''' </summary>
   Sub Add(ByVal nType As enuOwnerDrawn)
   Sub Add(ByVal sText As String)
   Sub Add(ByVal sText1 As String, ByVal sText2 As String)
   Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As System.Drawing.FontStyle, ByVal oColor As System.Drawing.Color)
   ''' <summary>
   ''' This overload and the Font overload below let a caller give either a style plus a point size
   ''' or a whole System.Drawing.Font. The four-argument FontStyle overload above it takes no size
   ''' at all.
   ''' </summary>
   Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As System.Drawing.FontStyle, ByVal fFontSize As Single, ByVal oColor As System.Drawing.Color)
   Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal oFont As System.Drawing.Font, ByVal oColor As System.Drawing.Color)

   ''' <exclude />
   <System.Runtime.InteropServices.Guid("14A9CFEF-7054-41B0-A946-8274911AD228")> _
   Enum enuOwnerDrawn
      enuText
      enuLine
      enuEmpty
      enuEmptyHalf
   End Enum
End Interface

<System.Runtime.InteropServices.Guid("1BC950F6-9293-41E0-9877-B3ABECAE5BA9")> _
Public Interface IOTPicture
#Region "painting and drawing methods"
   ''' <summary>
   ''' Colours on this surface are Integers, which the property declarations below note as
   ''' OLE_COLOR. IOTListBoxOwnerDrawn instead takes System.Drawing.Color.
   ''' </summary>
   Sub Line(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer)
   Sub LineIntoMargin(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer)
   ''' <summary>
   ''' The point count is a separate argument from the two coordinate arrays, so the caller supplies
   ''' lNumPoints independently of the arrays. ByRef on an array passes the array variable itself,
   ''' which lets the callee replace it.
   ''' </summary>
   Sub PolyLine(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Integer, ByVal lColor As Integer)
   Sub PolyLineIntoMargin(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Integer, ByVal lColor As Integer)
   ''' <summary>
   ''' Color and Font are typed Object, so the compiler accepts any value for them and checks
   ''' nothing until the implementation uses it.
   ''' </summary>
   Sub Text(ByVal sText As String, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal Color As Object, ByVal Font As Object, ByVal Format As enuTextFormat)
   ''' <summary>
   ''' TextWidth and TextHeight take no font, so the font they measure with comes from the
   ''' implementation's own state. The Ex variants take an explicit font object instead.
   ''' </summary>
   Function TextWidth(ByVal sText As String) As Single
   Function TextWidthEx(ByVal sText As String, ByVal oFont As Object) As Single
   Function TextHeight(ByVal sText As String) As Single
   Function TextHeightEx(ByVal sText As String, ByVal oFont As Object) As Single
   Sub DrawSignal(ByVal nSignal As enuSignals, ByVal fX As Single, ByVal fY As Single)
   Sub DrawBitmap(ByVal oPicture As Object, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal TransparentColor As Object)
   ''' <summary>
   ''' These conversions take an Integer scale of the kind returned by CreateScale, GetScale,
   ''' CreateUserDevScale, CreateUserDevScaleEx and Create3DIdentityScale.
   ''' </summary>
   Function XDevToUser(ByVal fDevX As Single, ByVal nScale As Integer) As Single
   Function YDevToUser(ByVal fDevY As Single, ByVal nScale As Integer) As Single
   Function XUserToDev(ByVal fUserX As Single, ByVal nScale As Integer) As Single
   Function YUserToDev(ByVal fUserY As Single, ByVal nScale As Integer) As Single
   ''' <summary>
   ''' PointDevToUser and PointUserToDev return a Boolean and hand the converted point back through
   ''' two ByRef Singles. If a caller passes an expression rather than a variable or writable
   ''' property there, the converted value is lost.
   ''' </summary>
   Function PointDevToUser(ByVal fDevX As Single, ByVal fDevY As Single, ByRef fUserX As Single, ByRef fUserY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean
   Function PointUserToDev(ByVal fUserX As Single, ByVal fUserY As Single, ByRef fDevX As Single, ByRef fDevY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean
   Function PointVisible(ByVal fX As Single, ByVal fY As Single, ByVal nScale As Integer) As Boolean
   Sub Refresh()
   ' scaling functions
   Function CreateScale(ByVal nGraphZone As enuPCDChartZone, ByVal fOriX As Single, ByVal fOriY As Single, ByVal fExtX As Single, ByVal fExtY As Single) As Integer
   Function SetChartAreaUserScaleFrom(ByVal nGraphZone As enuPCDChartZone, ByVal nFromScale As Integer) As Boolean
   Sub DestroyScale(ByVal nScale As Integer)
   ''' <summary>
   ''' GetScaleInfo has no return value and reports four Singles through ByRef parameters, so all
   ''' four arguments must be writable variables.
   ''' </summary>
   Sub GetScaleInfo(ByVal nScale As Integer, ByVal bUserScale As Boolean, ByRef fOriginX As Single, ByRef fOriginY As Single, ByRef fWidth As Single, ByRef fHeight As Single)
   Function GetScale(ByVal nGraphZone As enuPCDChartZone) As Integer
   ' notifications
   Sub GraphChange(ByRef oGraph As IOTGraph)
   Sub GraphSelChange(ByRef oGraph As IOTGraph)
   Sub CancelGraph(ByVal oGraph As IOTGraph)
   ' default settings
   Function GetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean
   Function SetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean
   Sub Triangle(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single, ByVal lLineColor As Integer, ByVal lFillColor As Integer)   ' utility drawing functions
   Sub Polygon(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Integer, ByVal lLineColor As Integer, ByVal lFillColor As Integer)
   ''' <summary>
   ''' Ellipse, SineWave and Arc take the size of one pixel in user units from the caller and write
   ''' an Integer back through ByRef nCount.
   ''' </summary>
   Sub Ellipse(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal lLineColor As Integer, ByVal lFillColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer)
   Sub SineWave(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fAmplitude As Single, ByVal fFrequency As Single, ByVal lLyneStyle As enuLineStyle, ByVal lLineColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer)
   Sub Arc(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fStartAngle As Single, ByVal fSweepAngle As Single, ByVal lLineColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer)
   ''' <summary>
   ''' GetPlotArea returns an enuPCDChartZone for a caption and plot type, and ReleasePlotArea takes
   ''' the same zone type back.
   ''' </summary>
   Function GetPlotArea(ByVal sCaption As String, ByVal nPlotType As enuPlotType) As enuPCDChartZone
   Sub ReleasePlotArea(ByVal nPlotArea As enuPCDChartZone)
   ''' <summary>
   ''' Colours arrive as a third ByRef Integer array beside the two coordinate arrays, with a single
   ''' count argument for all three.
   ''' </summary>
   Sub PolyLineWithColors(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Integer, ByRef anArrColors() As Integer)
   Sub VerticalMarker(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer)
   Sub ClipText(ByVal fX As Single, ByVal fY As Single, ByVal nOption As Integer, ByVal fLeft As Single, ByVal fRight As Single, ByVal fTop As Single, ByVal fBottom As Single, ByVal sText As String, ByVal lColor As Integer, ByRef oFont As Object)
   Function Clip(ByVal nChartZone As enuPCDChartZone, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fHPixelOffset As Single, ByVal fVPixelOffset As Single) As Boolean
#End Region
   Property PriceScalePosition() As enuPriceScalePosition
   ''' <summary>
   ''' Because PlotCaption is the Default property, it can be read or set with index syntax directly
   ''' on an IOTPicture reference, for example oPicture(nZone) = sText.
   ''' </summary>
   Default Property PlotCaption(ByVal nPlotArea As enuPCDChartZone) As String
   Property CurrentX() As Single
   Property CurrentY() As Single
   Property DrawMode() As enuPCDDrawMode
   Property LineStyle() As enuLineStyle
   Property LineWidth() As Short
   Property TextAlign() As Integer
   Property FillColor() As Integer 'OLE_COLOR
   Property FillStyle() As enuFillStyle
   Property BackColor() As Integer 'OLE_COLOR
   Property ForeColor() As Integer 'OLE_COLOR
   Property hDC() As Integer
   ReadOnly Property hWnd() As Integer
   ' device context specific functions
   Property DrawScale() As Integer
   Function GetGraphFont() As Object 'Font
   Sub SetGraphFont(ByVal oFont As Object)  'Font
   Property MousePointer() As Integer
   Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer 'OLE_COLOR
   Property PriceMagnet() As Boolean
   Property UseClip() As Boolean
   'differential TBO
   ReadOnly Property LeftTBO() As Integer
   ReadOnly Property RightTBO() As Integer
   'Texture methods
   Function LoadTexture(ByVal sPath As String, ByVal nBitmapPixelSize As Short, ByVal lTransparentColor As Integer) As Integer
   Sub Texture(ByVal lTextureId As Integer, ByVal lColor As Integer, ByVal fTU1 As Single, ByVal fTV1 As Single, ByVal fTU2 As Single, ByVal fTV2 As Single, ByVal fOffsetX As Single, ByVal fOffsetY As Single, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)
   ' high level graphic functions 
   Function CreateBuffer(ByVal oGraph As IOTGraph, ByVal lZOrder As enuZOrder, ByVal sDescription As String) As Integer
   Sub DestroyBuffer(ByVal lHandle As Integer)
   Sub EnableBuffer(ByVal lHandle As Integer, ByVal bEnable As Boolean, ByVal lScale As Integer)
   Sub ClearBuffer(ByVal lHandle As Integer)
   Sub DrawBuffer(ByVal lHandle As Integer)
   ''' <summary>
   ''' DrawBufferEx takes a start and a count for each of vertices, lines and arcs. The arc pair has
   ''' n prefixes and the other pairs have l prefixes, but all six are Integers.
   ''' </summary>
   Sub DrawBufferEx(ByVal lHandle As Integer, ByVal lDrawStartVertex As Integer, ByVal lDrawNumVertices As Integer, ByVal lDrawStartLine As Integer, ByVal lDrawNumLines As Integer, ByVal nDrawStartArc As Integer, ByVal nDrawNumArcs As Integer)
   Function CreateUserDevScale(ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer
   ''' <summary>
   ''' CreateUserDevScaleEx is CreateUserDevScale with a leading bLog flag. Both take a device
   ''' rectangle and a user rectangle and return an Integer scale.
   ''' </summary>
   Function CreateUserDevScaleEx(ByVal bLog As Boolean, ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer
   Function Create3DIdentityScale() As Integer
   Function WithinArea(ByVal nScale As Integer, ByVal fX As Single, ByVal fY As Single, ByVal bIncludeBorder As Boolean) As Boolean
   ''' <summary>
   ''' UserScales is a parameterized read-only property but not the Default property, so it must be
   ''' called by name.
   ''' </summary>
   ReadOnly Property UserScales(ByVal nScale As Integer) As TypeUserScale
   Sub ScaleScreenCoordinates(ByVal bConvertToMonitorCoordinates As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXAdjusted As Single, ByRef fYAdjusted As Single)
   Sub AsyncSetFocus(ByVal lWndLostFocus As Integer)
   Sub SetCrossHairs(ByVal bVisible As Boolean, ByVal lX As Integer)
   Property BufferDrawing() As Boolean
   ''' <summary>
   ''' RecalcChart takes the caller plot ByRef, so the implementation can replace the caller's
   ''' IOTSystemPlotEx variable.
   ''' </summary>
   Sub RecalcChart(ByVal nRecalc As enuRecalcChart, ByRef oCallerPlot As IOTSystemPlotEx)
   ReadOnly Property API() As Boolean
   ReadOnly Property OnePixelSizeX() As Single
   ReadOnly Property OnePixelSizeY() As Single
End Interface

<System.Runtime.InteropServices.Guid("3D0A06E1-ACA2-4541-B33F-20DA899EEEB2")> _
Public Interface IOTProcess
                         ''' <summary>
                         ''' The result is typed Object, so only the caller and the implementation
                         ''' know its real type. PercentDone is a Short, while IOTProcessStatus
                         ''' reports percentages as Singles.
                         ''' </summary>
                         Function ProcessIsPending() As Boolean
                         Sub Cancel()
   ReadOnly Property ProcessResult() As Object
   ReadOnly Property PercentDone() As Short
End Interface

''' <summary>
''' Unlike the other interfaces in this file, this one carries no Guid attribute, so it has no fixed
''' interface ID of its own.
''' </summary>
Public Interface IOTProcessCallback
   Sub AutoModeTimerFormClosed()
                         Sub AutoModeTimerTick()
                         Property mdiWindowState() As Short
                         ''' <summary>
                         ''' The statistics come back through the ByRef tSettings and stats
                         ''' structures rather than through a return value.
                         ''' </summary>
                         Sub CalculateGroupStatisticsPC(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nSymbolClass As enuSymbolClass, ByVal sCorrSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sStrategy As String, ByVal bUpdateFL As Boolean, ByRef tSettings As TypeGroupTraderSettings, ByRef stats As TSTATS)
                         ''' <summary>
                         ''' IsGroupSymbol returns a Boolean and also writes nSymbolClass and
                         ''' sCorrSymbol back through ByRef parameters.
                         ''' </summary>
                         Function IsGroupSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef nSymbolClass As enuSymbolClass, ByRef sCorrSymbol As String) As Boolean
                         ''' <summary>
                         ''' Two tSymbol structures come back by reference, together with the
                         ''' Boolean result.
                         ''' </summary>
                         Function ResolveSymbolEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef tDPSymbol As tSymbol, ByRef tSymbol As tSymbol) As Boolean
                         ''' <summary>
                         ''' bProcessSymbols has no passing modifier, which in VB.NET means ByVal,
                         ''' the same as the explicit ByVal on the parameter before it.
                         ''' </summary>
                         Sub ProcessCommands(ByVal bProcessCommands As Boolean, bProcessSymbols As Boolean)
                         Sub QueueAnalysis(ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
                         ''' <summary>
                         ''' vtData is untyped Object. The CmdRequestAdd* subs below instead take
                         ''' typed arguments, and all of them are Subs with no ByRef parameters, so
                         ''' no outcome comes back to the caller through these calls.
                         ''' </summary>
                         Sub CmdRequest(ByVal nCmd As enuCommandId, ByVal vtData As Object, ByVal nRequire As enuProcessRequire)
                         Sub CmdRequestAddSymbolToAnalyze(ByVal sList As String _
                                                    , ByVal sGroup As String _
                                                    , ByVal sSymbol As String _
                                                    , ByVal sCountry As String _
                                                    , ByVal sExchange As String _
                                                    , ByVal nSymbolType As enuSymbolType _
                                                    , ByVal nCommand As enuSymbolCommand _
                                                    , ByVal nPriority As enuSymbolTestPriority _
                                                    , ByVal nRequires As enuProcessRequire _
                                                    , ByVal nTrainingPass As enuNeuralNetworkPass _
                                                    )
                         ''' <summary>
                         ''' The Ex form is the sub above with nPeriodicity and nCompression
                         ''' inserted after nSymbolType. Positional argument lists written for one
                         ''' therefore do not fit the other.
                         ''' </summary>
                         Sub CmdRequestAddSymbolToAnalyzeEx(ByVal sList As String _
                                                       , ByVal sGroup As String _
                                                       , ByVal sSymbol As String _
                                                       , ByVal sCountry As String _
                                                       , ByVal sExchange As String _
                                                       , ByVal nSymbolType As enuSymbolType _
                                                       , ByVal nPeriodicity As enuPeriodicity _
                                                       , ByVal nCompression As Short _
                                                       , ByVal nCommand As enuSymbolCommand _
                                                       , ByVal nPriority As enuSymbolTestPriority _
                                                       , ByVal nRequires As enuProcessRequire _
                                                       , ByVal nTrainingPass As enuNeuralNetworkPass _
                                                       )
                         Sub CmdRequestAddDataItem(ByVal nCommand As enuCommandId _
                                               , ByVal oRTData As IOTRTData _
                                               , ByVal nPeriodicity As enuPeriodicity _
                                               , ByVal nCompression As Short _
                                               , ByVal dStartDate As Date _
                                               , ByVal dEndDate As Date _
                                               , ByVal nNumRecs As Integer _
                                               , ByVal nPriority As enuSymbolTestPriority _
                                               , ByVal nRequires As enuProcessRequire _
                                               , ByVal bDeleteData As Boolean _
                                               , ByVal bDownloadData As Boolean _
                                               )
                         Function NeedToRunSignalOnSymbol(ByVal oSymbol As INSSymbol _
                                                     , ByVal nSubSet As enumRunType _
                                                     , ByVal dtSettings As Date _
                                                     ) As Boolean
                         ''' <summary>
                         ''' LoadOTData returns an Integer. LoadOTDataNET returns an IOTDP, takes an
                         ''' IPeriod in place of the periodicity and compression pair, and hands
                         ''' bAdjustNumRec and dStartDate back by reference.
                         ''' </summary>
                         Function LoadOTData(ByVal oSymbol As INSSymbol _
                                          , ByVal dMarketDate As Date _
                                          , ByVal nDataType As enuSymbolType _
                                          , ByVal nPeriodicity As enuPeriodicity _
                                          , ByVal nCompression As Short _
                                          ) As Integer
                         Function LoadOTDataNET(ByVal oSymbol As INSSymbol _
                                         , ByVal dMarketDate As Date _
                                         , ByVal nDataType As enuSymbolType _
                                         , ByVal oPeriod As IPeriod _
                                         , ByRef bAdjustNumRec As Boolean _
                                         , ByRef dStartDate As Date _
                                         ) As SyveVan.IOTDP
                         Sub frmFocusListDataChanged()
                         Sub frmFocusListDataChangedSetup()
                         Sub frmFocusListDateOfSignals(ByVal dDate As Date)
                         Sub frmFocusListFreeObjectReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchangeName As String, ByVal nSymbolType As enuSymbolType)
                         Sub frmFocusListRefreshRow(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
                         Sub frmFocusListApplyChartOptions()
                         Function frmFocusListSymbolExists(ByVal sSymbol As String, ByVal bAdd As Boolean, ByVal sListID As String) As Boolean
                         Sub frmFocusListUpdateSymbolFilter(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nType As enuSymbolType)
                         Sub frmFocusListUpdateTimeframeSignals()
                         Sub frmFocusListCheckKeyDown(ByVal nKeyCode As Integer, ByVal nShift As Integer)
                         Sub StartupRealtime(ByVal nStartupType As enuRTStartup)
   Sub ManageTemplates()
   Sub ViewDataPeriod()
   Sub EditTradeplans()
   ''' <summary>
   ''' bOnStartup has no passing modifier and is therefore ByVal. The same holds for bShow in
   ''' ShowSplash and for both parameters of GetLoadSave.
   ''' </summary>
   Sub ImportPriorSettings(bOnStartup As Boolean)
   Sub ShowRepairForm()
   Sub CloseAllCharts()
   Sub ShowRegistration()
   Function Edition(ByVal bMainProductOnly As Boolean) As String
   Sub SetupChartControls()
   Sub UpdateChartDate()
   Property ChartDays() As Integer
   Property ChartDate() As Date
   Function FormatSubscriptionsInfo() As String
   Sub SubmitLogs()
   Sub ShowDeleteProfile()
   Property FLVisible() As Boolean
   Sub FLRefresh()
   Sub FLSetFocus()
   Function ValidProfileToImport(ByVal sPath As String, ByVal bAlertUI As Boolean) As Boolean
   Function ImportSymbols(ByVal sPath As String, ByVal nImportList As enuScanList, ByVal sListID As String) As Boolean
   Sub ChartBookReload(ByVal bAllCharts As Boolean, ByVal sSpecificSymbol As String)
   ''' <summary>
   ''' AddNewSymbol passes sSymbol, sCountry and sExchange ByRef, so the implementation can rewrite
   ''' the caller's values while also returning a Boolean.
   ''' </summary>
   Function AddNewSymbol(ByVal nSymbolType As enuSymbolType, ByRef sSymbol As String, ByRef sCountry As String, ByRef sExchange As String) As Boolean
   Sub EditPatterns()
   Sub EditPrintSetup()
   Function ProcessSymbolCmdCount() As Integer
   Function DetermineAnalysisPriority(ByVal oAnalyze As IAnalyze) As enuSymbolTestPriority
   Sub DoBatchDelete(ByVal nCurrentGrid As enuFLGrid, ByVal nOptionDeleteData As enuDeleteData, ByVal nNumBars As Integer, ByVal dDate As Date)
   Sub RunTestsAndSignals(ByVal bDoTests As Boolean, ByVal bDoSignals As Boolean, ByVal dDateMarket As Date, ByVal dDateSignals As Date, ByVal nSubSet As Short, ByVal bLabMode As Boolean, ByVal nTrainingPass As enuNeuralNetworkPass, ByVal bGroupComponents As Boolean, ByVal bRunPortfolioSimulation As Boolean, ByVal bCacheData As Boolean)
   Sub UpdateAllStrategyTables()
   Sub PreventShadows(ByVal bReRender As Boolean)
   Function GetLoadSave(sDataSource As String, sDataPath As String) As SyveVan.INSLoadSave
   ''' <summary>
   ''' GetLoginInfo has no return value and fills all eight parameters by reference. Every argument
   ''' must be a writable variable for its value to reach the caller.
   ''' </summary>
   Sub GetLoginInfo(ByRef sService As String, ByRef sUserName As String, ByRef sPassword As String, ByRef sLibrary As String, ByRef sProgID As String, ByRef sDatafeedName As String, ByRef sHostName As String, ByRef nTimeout As Short)
   Sub ClearDataQueue()
   Sub UpdateProfile(ByVal sProfilePath As String)
   Function GetLoadSaveDataSources() As String()
   Sub SetActiveChart(ByVal oChart As INSChart)
   Sub ChangeSymbolPriority(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nTestPriority As enuSymbolTestPriority)
   Sub ChartControlMaximize(ByVal oChartMaximized As INSChart)
   Sub ChartControlRestore(ByVal oChart As INSChart)
   Sub ChartControlMinimize(ByVal oChart As INSChart)
   Sub ChartControlClose(ByVal oChart As INSChart)
   Sub ToggleGroup(ByVal oChart As INSChart)
   Function GetProductInstallPath(ByVal sProduct As String) As String
   Sub DownloadWEBIniFile(ByVal bRetry As Boolean)
   Sub ShowSplash(bShow As Boolean)
   Sub frmFocusListRefreshData()
   Sub frmFocusListSetFontSize(ByVal fFontSize As Single, ByVal bAdvanceFLEnabled As Boolean)
   Function QuickChartChartSymbol(ByVal sSymbol As String) As Boolean
   Function GetPatternPower() As enuPatternPower
   Sub AddSpreadSymbolToFocusList(ByVal oSymbol As INSSymbol, ByVal sListID As String, ByVal nSourceID As Integer)
   ''' <summary>
   ''' The tSymbol array and nNumSym both come back by reference, and bGetCountOnly sits beside them
   ''' in the signature.
   ''' </summary>
   Sub GetStaticListSymbols(ByVal sListID As String, ByVal bGetCountOnly As Boolean, ByRef atTSymbol() As tSymbol, ByRef nNumSym As Integer)
End Interface

<System.Runtime.InteropServices.Guid("64211E0D-1DA1-4FCF-9ADE-21027705B57D")> _
Public Interface IOTProcessStatus
   Sub ProcessError(ByVal sErrorMessage As String)
   Property ProcessMajor() As String
   Property ProcessPercent() As Single
   Property ProcessMinorPercent() As Single
   ''' <summary>
   ''' ProcessIsDone, ProcessIsCanceled and ProcessIsCancelable are read-write, so any holder of the
   ''' interface can set them, not only the implementation.
   ''' </summary>
   Property ProcessIsDone() As Boolean
   Property ProcessIsCanceled() As Boolean
   Property ProcessIsCancelable() As Boolean
   Sub CancelProcess()
   Property GameSymbol() As String
   Sub PauseQueue(ByVal bPause As Boolean)
   Sub DoEvents(ByVal bPauseQueue As Boolean)
   Sub PauseDataServer(ByVal bPause As Boolean)
   ''' <summary>
   ''' AnalyzeTime and PatternsTime take an Integer count of milliseconds. RTTimeSinceLastUpdate
   ''' takes seconds, like IOTRealTimeClient.OnTimeSinceLastUpdate.
   ''' </summary>
   Sub AnalyzeTime(ByVal nNumMiliSeconds As Integer)
   Sub PatternsTime(ByVal nNumMiliSeconds As Integer)
   Sub DebugStats(ByVal sStats As String)
   Sub RTTimeSinceLastUpdate(ByVal nNumSecond As Integer)
End Interface

<System.Runtime.InteropServices.Guid("04BD6700-77EC-47E3-A0BB-8996464434D2")> _
Public Interface IOTProcessV2
   ''' <summary>
   ''' IOTProcessV2 repeats the four members of IOTProcess and adds StatusMessage without inheriting
   ''' from it. An IOTProcessV2 reference therefore cannot stand where an IOTProcess is required
   ''' unless the object implements both interfaces.
   ''' </summary>
   Function ProcessIsPending() As Boolean
   Sub Cancel()
   ReadOnly Property ProcessResult() As Object
   ReadOnly Property PercentDone() As Short
   ReadOnly Property StatusMessage() As String 'message in the (logging) status bar
End Interface

<System.Runtime.InteropServices.Guid("6E4000E9-FD6C-49D7-A9D5-7F70F972A118")> _
Public Interface IOTRTData
   ''' <summary>
   ''' AddFieldInterest returns an Integer per enuField. The getters below read a field as a Date, a
   ''' String or a Double, depending on which one is called.
   ''' </summary>
   Function AddFieldInterest(ByVal nField As enuField) As Integer
   Function GetRTFieldDate(ByVal nField As enuField) As Date
   Function GetRTFieldString(ByVal nField As enuField) As String
   Function GetRTFieldDouble(ByVal nField As enuField) As Double
   Function GetRTStatistic(ByVal nField As enuField) As String
   Function GetRTStatisticEx(ByVal nField As enuChartField, ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short, ByVal bShort As Boolean) As String 'date value need to be formatted with bShort being True/False
   ''' <summary>
   ''' GetEODSingle returns the value and writes its time stamp back through ByRef dTimeStamp.
   ''' </summary>
   Function GetEODSingle(ByVal nField As enuField, ByRef dTimeStamp As Date) As Single

   'methods
   Sub LoadData(ByVal sPath As String, ByVal nSourceIndex As Short)
   Sub ReLoadData(ByVal bDelete As Boolean, ByVal bDownload As Boolean)
   Sub SaveData()
   ''' <summary>
   ''' Dispose is an ordinary member here. IOTRTData does not inherit IDisposable, so a Using block
   ''' cannot call it.
   ''' </summary>
   Sub Dispose()
   'properties
   Property Symbol() As String
   Property Name() As String
   Property Country() As String
   Property Exchange() As String
   Property ExchangeAll() As String
   Property SymbolType() As enuSymbolType
   Property Group() As String
   Property SymbolClass() As enuSymbolClass
   Property RelativeSymbol() As String
   Property AllSessions() As Boolean

   ReadOnly Property DataLoadDone() As Boolean
   ''' <summary>
   ''' Because DataLoadDonePC is the Default property, rtData(nPeriodicity, nCompression) reads it.
   ''' The other PC properties and DP take the same pair but must be named.
   ''' </summary>
   Default ReadOnly Property DataLoadDonePC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
   ReadOnly Property InitialDataLoaded() As Boolean
   ReadOnly Property InitialDataLoadedPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
   ReadOnly Property DataOutdated() As Boolean
   ReadOnly Property DataOutdatedPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As Boolean
   ''' <summary>
   ''' DP returns an IOTDP for one periodicity and compression pair. This is the same type that
   ''' IOTGraphManager.CreateSystemPlot takes and that LoadOTDataNET returns.
   ''' </summary>
   ReadOnly Property DP(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As IOTDP
   ReadOnly Property TradePeriodPC(ByVal nPeriodidicty As enuPeriodicity, ByVal nCompression As Short) As INSTradePeriodPC
   ReadOnly Property ReferenceCount() As Integer
End Interface

<System.Runtime.InteropServices.Guid("41CE0620-8910-4F79-A872-9B19922D0B72")> _
Public Interface IOTRealTimeClient
   ''' <summary>
   ''' Every client member is a Sub with only ByVal parameters, so the client cannot hand anything
   ''' back to the caller through these calls.
   ''' </summary>
   Sub OnLogon(ByVal nErrCode As enuErrorCode)
   Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
   Sub OnConnect()
   ''' <summary>
   ''' Fields and values arrive as two separate arrays with a Short count. OnDataChange below uses
   ''' an Integer count instead.
   ''' </summary>
   Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anArrFields() As enuField, ByVal aoArrvalues() As Object, ByVal bCorrection As Boolean)
   ''' <summary>
   ''' Bar data arrives as one array per price field, all with a single nNumRecs count. Times come
   ''' as Doubles here rather than as Date.
   ''' </summary>
   Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adArrDateTime() As Double, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)
   Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)
   Sub OnStatusMessage(ByVal sMessage As String)
   Sub OnUserMessage(ByVal sMessage As String)
   Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)
   Sub OnTimeSinceLastUpdate(ByVal lNumSeconds As Integer)
   ''' <summary>
   ''' OnServerCorrection identifies the series by its symbol fields plus periodicity and
   ''' compression, rather than by a symbol handle.
   ''' </summary>
   Sub OnServerCorrection(ByVal sCountry As String _
                     , ByVal sExchange As String _
                     , ByVal nSymbolType As enuSymbolType _
                     , ByVal sSymbol As String _
                     , ByVal nPeriodicity As enuPeriodicity _
                     , ByVal nCompression As Short _
                     )
End Interface

<System.Runtime.InteropServices.Guid("3E2F25F0-FEDB-437B-9953-9E6F4381349C")> _
Public Interface IOTRealTimeV2
   ReadOnly Property VendorName() As String
   ''' <summary>
   ''' Because Connected is the Default property, rt(nService) reads the state of one service.
   ''' </summary>
   Default ReadOnly Property Connected(ByVal nService As enuService) As Boolean
   Sub Initialize(ByVal sHost As String, ByVal sUser As String, ByVal sPassword As String, ByVal nTimeOut As Short)
   Sub Terminate()
   ''' <summary>
   ''' OpenSymbol returns an Integer, the same type that RequestData, RequestFields and CloseSymbol
   ''' take as lSymbolHandle and that the client callbacks receive.
   ''' </summary>
   Function OpenSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bUsePrePostMarketData As Boolean) As Integer
   Function RequestData(ByVal lSymbolHandle As Integer, ByVal dStartDatetime As Date, ByVal dEndDateTime As Date, ByVal nNumRecs As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nDownloadCompression As Short, ByVal bDownloadPrePostMarketData As Boolean) As Boolean
   Property RequestFields(ByVal lSymbolHandle As Integer) As Integer
   Sub CloseSymbol(ByVal lSymbolHandle As Integer)
   Function VendorSymbol(ByVal sOTSymbol As String, ByVal sCountry As String, ByVal sOTExchange As String, ByVal nSymbolType As enuSymbolType) As String 'returns the vendor symbol
   ''' <summary>
   ''' Advise takes the client ByRef together with an Integer event mask and returns an Integer.
   ''' Unadvise takes an Integer lCookie.
   ''' </summary>
   Function Advise(ByRef oRTClient As IOTRealTimeClient, ByVal lAdvEventMask As Integer) As Integer
   Sub Unadvise(ByVal lCookie As Integer)
   ReadOnly Property EnableFastNotify() As Boolean
End Interface

<System.Runtime.InteropServices.Guid("6D9FCD19-757C-42F7-A194-A2E3F652F70A")> _
Public Interface IOTSeasonalityData
   ''' <summary>
   ''' IOTSeasonalityData has this single read-only member, so an implementer needs to supply
   ''' nothing else.
   ''' </summary>
   ReadOnly Property Commodity() As String
End Interface
