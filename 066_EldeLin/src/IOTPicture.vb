' Describes the drawing surface that graphs render through. It offers line, polygon, text, shape,
' bitmap and texture primitives, along with conversions between device coordinates and user
' coordinates. Coordinate work goes through Int32 scale handles that CreateScale or the
' CreateUserDevScale variants create and DestroyScale releases, and most conversion calls take one
' as nScale. Colours, line style, fill, font, clipping and price magnet are held as properties of
' the surface rather than passed to each primitive. Retained geometry uses separate Int32 buffer
' handles, created per graph by CreateBuffer and released by DestroyBuffer.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
''' <summary>
''' This GUID is the interface's COM identity, and callers bind to it and to the member order.
''' </summary>
<Guid("85C1CC03-F6A6-4BD5-B574-4E21C7716265")> _
Public Interface IOTPicture
    ' basic drawing methods
    Sub Line(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lWidth As Int32, ByVal lColor As Int32)
    ''' <summary>
    ''' It takes the same flags and endpoints as Line but has no lWidth argument.
    ''' </summary>
    Sub LineIntoMargin(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Int32)
    ''' <summary>
    ''' The X and Y arrays are paired by index, and lNumPoints gives how many points are read from
    ''' them. They are ByRef to avoid copying but are inputs here.
    ''' </summary>
    Sub PolyLine(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Int32, ByVal lColor As Int32)

    Sub PolyLineIntoMargin(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Int32, ByVal lColor As Int32)

    ''' <summary>
    ''' Color and Font are typed Object, so late-bound callers can pass whatever colour and font
    ''' values the implementation accepts. Format is applied within the Width by Height box.
    ''' </summary>
    Sub Text(ByVal sText As String, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal Color As Object, ByVal Font As Object, ByVal Format As enuTextFormat)

    Function TextWidth(ByVal sText As String) As Single
    ''' <summary>
    ''' The Ex forms measure with an explicit font; the plain forms take none.
    ''' </summary>
    Function TextWidthEx(ByVal sText As String, ByVal oFont As Object) As Single
    Function TextHeight(ByVal sText As String) As Single
    Function TextHeightEx(ByVal sText As String, ByVal oFont As Object) As Single

    Sub DrawSignal(ByVal nSignal As enuSignals, ByVal fX As Single, ByVal fY As Single)

    Sub DrawBitmap(ByVal oPicture As Object, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal TransparentColor As Object)

    ' points
    Function XDevToUser(ByVal fDevX As Single, ByVal nScale As Int32) As Single

    Function YDevToUser(ByVal fDevY As Single, ByVal nScale As Int32) As Single
    Function XUserToDev(ByVal fUserX As Single, ByVal nScale As Int32) As Single

    Function YUserToDev(ByVal fUserY As Single, ByVal nScale As Int32) As Single
    ''' <summary>
    ''' Results come back through the ByRef outputs, and the Boolean is returned alongside them.
    ''' bPriceMagnet is a per-call flag, separate from the surface-wide PriceMagnet property.
    ''' </summary>
    Function PointDevToUser(ByVal fDevX As Single, ByVal fDevY As Single, ByRef fUserX As Single, ByRef fUserY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Int32) As Boolean

    ''' <summary>
    ''' This is the reverse of PointDevToUser, with the same Boolean result and per-call magnet
    ''' flag.
    ''' </summary>
    Function PointUserToDev(ByVal fUserX As Single, ByVal fUserY As Single, ByRef fDevX As Single, ByRef fDevY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Int32) As Boolean
    Function PointVisible(ByVal fX As Single, ByVal fY As Single, ByVal nScale As Int32) As Boolean

    ' refresh
    Sub Refresh()

    ' printing
    Function CreateScale(ByVal nGraphZone As enuPCDChartZone, ByVal fOriX As Single, ByVal fOriY As Single, ByVal fExtX As Single, ByVal fExtY As Single) As Int32

    ''' <summary>
    ''' It takes an existing scale handle for the given zone and reports success as a Boolean.
    ''' </summary>
    Function SetChartAreaUserScaleFrom(ByVal nGraphZone As enuPCDChartZone, ByVal nFromScale As Int32) As Boolean

    ''' <summary>
    ''' It releases a handle from CreateScale or a CreateUserDevScale variant; the handle is not
    ''' meant for further conversions.
    ''' </summary>
    Sub DestroyScale(ByVal nScale As Int32)
    ''' <summary>
    ''' bUserScale chooses whether the user or the device rectangle of the scale is written to the
    ''' four ByRef outputs.
    ''' </summary>
    Sub GetScaleInfo(ByVal nScale As Int32, ByVal bUserScale As Boolean, ByRef fOriginX As Single, ByRef fOriginY As Single, ByRef fWidth As Single, ByRef fHeight As Single)

    Function GetScale(ByVal nGraphZone As enuPCDChartZone) As Int32

    ' new picture
    Sub GraphChange(ByRef oGraph As IOTGraph)

    ''' <summary>
    ''' Like GraphChange, it takes the graph ByRef, so the implementation can replace the caller's
    ''' reference.
    ''' </summary>
    Sub GraphSelChange(ByRef oGraph As IOTGraph)

    Sub CancelGraph(ByVal oGraph As IOTGraph)

    ' default settings for graph
    Function GetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean

    ''' <summary>
    ''' Both default-settings members pass oSettings ByRef, so Get can hand back a new object and
    ''' Set can substitute the stored one.
    ''' </summary>
    Function SetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean

    ' shapes
    Sub Triangle(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single, ByVal lLineColor As Integer, ByVal lFillColor As Integer)

    Sub Polygon(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Int32, ByVal lLineColor As Int32, ByVal lFillColor As Int32)

    ''' <summary>
    ''' The two per-pixel arguments and the ByRef nCount follow the same pattern as SineWave and
    ''' Arc.
    ''' </summary>
    Sub Ellipse(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal lLineColor As Int32, ByVal lFillColor As Int32, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer)

    Sub SineWave(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fAmplitude As Single, ByVal fFrequency As Single, ByVal lLyneStyle As enuLineStyle, ByVal lLineColor As Int32, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer)

    Sub Arc(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fStartAngle As Single, ByVal fSweepAngle As Single, ByVal lLineColor As Int32, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer)

    ' plot area management
    Function GetPlotArea(ByVal sCaption As String, ByVal nPlotType As enuPlotType) As enuPCDChartZone

    ''' <summary>
    ''' It pairs with GetPlotArea: the zone returned there is the one to release here.
    ''' </summary>
    Sub ReleasePlotArea(ByVal nPlotArea As enuPCDChartZone)

    ' double polyline that rendered by colors
    Sub PolyLineWithColors(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Int32, ByRef anArrColors() As Integer)

    ' marker
    Sub VerticalMarker(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Int32)

    ''' <summary>
    ''' oFont is ByRef, so the call may replace the caller's font reference.
    ''' </summary>
    Sub ClipText(ByVal fX As Single, ByVal fY As Single, ByVal nOption As Int32, ByVal fLeft As Single, ByVal fRight As Single, ByVal fTop As Single, ByVal fBottom As Single, ByVal sText As String, ByVal lColor As Int32, ByRef oFont As Object)

    ' clipping
    Function Clip(ByVal nChartZone As enuPCDChartZone, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fHPixelOffset As Single, ByVal fVPixelOffset As Single) As Boolean

    Property PriceScalePosition() As enuPriceScalePosition
    ''' <summary>
    ''' This is a default indexed property, so picture(zone) reads or sets that zone's caption
    ''' without naming PlotCaption.
    ''' </summary>
    Default Property PlotCaption(ByVal nPlotArea As enuPCDChartZone) As String
    Property CurrentX() As Single
    Property CurrentY() As Single

    Property DrawMode() As enuPCDDrawMode
    Property LineStyle() As enuLineStyle
    Property LineWidth() As Short
    Property TextAlign() As Int32
    Property FillColor() As Int32
    Property FillStyle() As enuFillStyle
    Property BackColor() As Int32
    Property ForeColor() As Int32

    ''' <summary>
    ''' hDC can be set, while hWnd is read-only.
    ''' </summary>
    Property hDC() As Int32
    ReadOnly Property hWnd() As Int32
    Property DrawScale() As Int32

    ' font
    Function GetGraphFont() As Object
    ''' <summary>
    ''' Releases a font taken from GetGraphFont; the two calls are paired.
    ''' </summary>
    Sub ResetGraphFont(ByVal oFont As Object)

    Sub SetGraphFont(ByVal oFont As Object)

    Property MousePointer() As Int32

    ''  Pallette
    Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Int32

    Property PriceMagnet() As Boolean
    Property UseClip() As Boolean

    ReadOnly Property LeftTBO() As Int32

    ReadOnly Property RightTBO() As Int32

    ' texture mapping
    Function LoadTexture(ByVal sPath As String, ByVal nBitmapPixelSize As Short, ByVal lTransparentColor As Int32) As Int32

    ''' <summary>
    ''' lTextureId is the Int32 that LoadTexture returns. The TU/TV pairs pick the texture region,
    ''' and fX, fY, fWidth and fHeight give the target rectangle.
    ''' </summary>
    Sub Texture(ByVal lTextureId As Int32, ByVal lColor As Int32, ByVal fTU1 As Single, ByVal fTV1 As Single, ByVal fTU2 As Single, ByVal fTV2 As Single, ByVal fOffsetX As Single, ByVal fOffsetY As Single, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)

    ' object buffer
    Function CreateBuffer(ByVal oGraph As IOTGraph, ByVal lZOrder As enuZOrder, ByVal sDescription As String) As Int32

    ''' <summary>
    ''' It releases a handle that CreateBuffer returned for a graph.
    ''' </summary>
    Sub DestroyBuffer(ByVal lHandle As Int32)

    ''' <summary>
    ''' The enable flag travels together with a scale handle.
    ''' </summary>
    Sub EnableBuffer(ByVal lHandle As Int32, ByVal bEnable As Boolean, ByVal lScale As Int32)

    Sub ClearBuffer(ByVal lHandle As Int32)

    Sub DrawBuffer(ByVal lHandle As Int32)

    ''' <summary>
    ''' Each Start/Num pair selects a run of vertices, lines or arcs in the buffer, so a part of it
    ''' can be drawn.
    ''' </summary>
    Sub DrawBufferEx(ByVal lHandle As Int32, ByVal lDrawStartVertex As Int32, ByVal lDrawNumVertices As Int32, ByVal lDrawStartLine As Int32, ByVal lDrawNumLines As Int32, ByVal nDrawStartArc As Int32, ByVal nDrawNumArcs As Int32)

    ' 3D Object Viewer
    Function CreateUserDevScale(ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Int32

    ''' <summary>
    ''' It matches CreateUserDevScale with a leading bLog flag, and maps a device rectangle onto a
    ''' user rectangle.
    ''' </summary>
    Function CreateUserDevScaleEx(ByVal bLog As Boolean, ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Int32

    Function Create3DIdentityScale() As Int32

    Function WithinArea(ByVal nScale As Int32, ByVal fX As Single, ByVal fY As Single, ByVal bIncludeBorder As Boolean) As Boolean

    ''' <summary>
    ''' It is indexed by a scale handle and returns that scale's TypeUserScale record.
    ''' </summary>
    ReadOnly Property UserScales(ByVal nScale As Int32) As TypeUserScale

    ''' <summary>
    ''' bConvertToMonitorCoordinates picks the direction of the conversion; the result comes back in
    ''' the two ByRef outputs.
    ''' </summary>
    Sub ScaleScreenCoordinates(ByVal bConvertToMonitorCoordinates As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXAdjusted As Single, ByRef fYAdjusted As Single)

    Sub AsyncSetFocus(ByVal lWndLostFocus As Int32)
    Sub SetCrossHairs(ByVal bVisible As Boolean, ByVal lX As Int32)

    Property BufferDrawing() As Boolean
    ''' <summary>
    ''' oCallerPlot is ByRef, so the implementation can replace the caller's plot reference.
    ''' </summary>
    Sub RecalcChart(ByVal nRecalc As enuRecalcChart, ByRef oCallerPlot As IOTSystemPlotEx)

    ReadOnly Property API() As Boolean
    ReadOnly Property OnePixelSizeX() As Single
    ReadOnly Property OnePixelSizeY() As Single
End Interface
