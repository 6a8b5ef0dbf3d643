' Declares the drawing surface that graphs render through: primitive drawing, text measurement,
' conversion between device and user coordinates under numbered scales, per-zone plot areas and
' captions, textures and buffered drawing. Scales and buffers are identified by Integer numbers.
' CreateScale, the CreateUserDevScale functions and CreateBuffer return these numbers, and
' DestroyScale and DestroyBuffer take them back. Textures likewise use the Integer that
' LoadTexture returns. Drawing state such as colors, line style, fill and font is held in
' read/write properties, while some calls also take a color directly.
Imports System
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic

<Guid("505D3607-8364-4715-B637-8005E701EC9B")> Public Interface IOTPicture

#Region "Methods"
    ''' <summary>
    ''' Line and LineIntoMargin share exactly the same parameter list, so only the method chosen
    ''' decides which variant runs.
    ''' </summary>
    Sub Line(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer)
    Sub LineIntoMargin(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer)
    ''' <summary>
    ''' The X and Y arrays are parallel, and lNumPoints is passed separately, so the point count is
    ''' not taken from the array lengths. Both arrays are ByRef, which lets an implementation
    ''' replace the caller's array references.
    ''' </summary>
    Sub PolyLine(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Integer, ByVal lColor As Integer)
    Sub PolyLineIntoMargin(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Integer, ByVal lColor As Integer)
    ''' <summary>
    ''' Color and Font are typed Object here, whereas Line and PolyLine take an Integer color, so
    ''' any value compiles at this call.
    ''' </summary>
    Sub Text(ByVal sText As String, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal Color As Object, ByVal Font As Object, ByVal Format As enuTextFormat)
    ''' <summary>
    ''' The Ex forms differ from TextWidth and TextHeight only by an extra font Object argument.
    ''' </summary>
    Function TextWidth(ByVal sText As String) As Single
    Function TextWidthEx(ByVal sText As String, ByVal oFont As Object) As Single
    Function TextHeight(ByVal sText As String) As Single
    Function TextHeightEx(ByVal sText As String, ByVal oFont As Object) As Single
    Sub DrawSignal(ByVal nSignal As enuSignals, ByVal fX As Single, ByVal fY As Single)
    Sub DrawBitmap(ByVal oPicture As Object, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal TransparentColor As Object)
    ''' <summary>
    ''' Single-axis conversions between device and user units. Each one takes an nScale number,
    ''' which is the value CreateScale and the CreateUserDevScale functions return.
    ''' </summary>
    Function XDevToUser(ByVal fDevX As Single, ByVal nScale As Integer) As Single
    Function YDevToUser(ByVal fDevY As Single, ByVal nScale As Integer) As Single
    Function XUserToDev(ByVal fUserX As Single, ByVal nScale As Integer) As Single
    Function YUserToDev(ByVal fUserY As Single, ByVal nScale As Integer) As Single
    ''' <summary>
    ''' Converts both coordinates in one call, writes the results into the ByRef outputs and returns
    ''' a Boolean. bPriceMagnet is a per-call flag, separate from the PriceMagnet property declared
    ''' below.
    ''' </summary>
    Function PointDevToUser(ByVal fDevX As Single, ByVal fDevY As Single, ByRef fUserX As Single, ByRef fUserY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean
    Function PointUserToDev(ByVal fUserX As Single, ByVal fUserY As Single, ByRef fDevX As Single, ByRef fDevY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean
    Function PointVisible(ByVal fX As Single, ByVal fY As Single, ByVal nScale As Integer) As Boolean
    Sub Refresh()
    ''' <summary>
    ''' Returns an Integer of the kind that DestroyScale, GetScaleInfo, WithinArea and the
    ''' conversion members take as nScale. The origin and extent Singles describe the scale for the
    ''' given chart zone.
    ''' </summary>
    Function CreateScale(ByVal nGraphZone As enuPCDChartZone, ByVal fOriX As Single, ByVal fOriY As Single, ByVal fExtX As Single, ByVal fExtY As Single) As Integer
    Function SetChartAreaUserScaleFrom(ByVal nGraphZone As enuPCDChartZone, ByVal nFromScale As Integer) As Boolean
    Sub DestroyScale(ByVal nScale As Integer)
    ''' <summary>
    ''' All four geometry values come back through ByRef parameters. bUserScale is passed in with
    ''' the scale number.
    ''' </summary>
    Sub GetScaleInfo(ByVal nScale As Integer, ByVal bUserScale As Boolean, ByRef fOriginX As Single, ByRef fOriginY As Single, ByRef fWidth As Single, ByRef fHeight As Single)
    Function GetScale(ByVal nGraphZone As enuPCDChartZone) As Integer

    'Graph Manager Calls
    Sub GraphChange(ByRef oGraph As IOTGraph)
    ''' <summary>
    ''' GraphChange and GraphSelChange take the graph ByRef, while CancelGraph takes it ByVal. Only
    ''' the first two can therefore replace the caller's reference.
    ''' </summary>
    Sub GraphSelChange(ByRef oGraph As IOTGraph)
    Sub CancelGraph(ByVal oGraph As IOTGraph)
    ''' <summary>
    ''' Settings travel as an Object through a ByRef parameter keyed by enuGraphType, so the Get
    ''' form can hand back a new object to the caller's variable.
    ''' </summary>
    Function GetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean
    Function SetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean

    Sub Triangle(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single, ByVal lLineColor As Integer, ByVal lFillColor As Integer)
    Sub Polygon(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Integer, ByVal lLineColor As Integer, ByVal lFillColor As Integer)
    ''' <summary>
    ''' Ellipse, SineWave and Arc each take the size of one pixel in user units for both axes and
    ''' hand an Integer count back through ByRef nCount.
    ''' </summary>
    Sub Ellipse(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal lLineColor As Integer, ByVal lFillColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer)
    Sub SineWave(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fAmplitude As Single, ByVal fFrequency As Single, ByVal lLyneStyle As enuLineStyle, ByVal lLineColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer)
    Sub Arc(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fStartAngle As Single, ByVal fSweepAngle As Single, ByVal lLineColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer)
    ''' <summary>
    ''' GetPlotArea hands out an enuPCDChartZone for a caption and plot type, and ReleasePlotArea
    ''' takes such a zone back. The two calls are paired by that value.
    ''' </summary>
    Function GetPlotArea(ByVal sCaption As String, ByVal nPlotType As enuPlotType) As enuPCDChartZone
    Sub ReleasePlotArea(ByVal nPlotArea As enuPCDChartZone)
    ''' <summary>
    ''' Works like PolyLine with a third parallel array of Integer colors. The count still comes
    ''' from lNumPoints, not from the array lengths.
    ''' </summary>
    Sub PolyLineWithColors(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Integer, ByRef anArrColors() As Integer)
    Sub VerticalMarker(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer)
    Sub ClipText(ByVal fX As Single, ByVal fY As Single, ByVal nOption As Integer, ByVal fLeft As Single, ByVal fRight As Single, ByVal fTop As Single, ByVal fBottom As Single, ByVal sText As String, ByVal lColor As Integer, ByRef oFont As Object)  'nOption represents text alignment (0=LeftTop, 1=LeftCenter, 2= LeftBottom,4=CenterTop, 5=CenterCenter, 6=CenterBottom,8=RightTop,9=RightCenter,10=RightBottom,12=EnterAlign)
    Function Clip(ByVal nChartZone As enuPCDChartZone, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fHPixelOffset As Single, ByVal fVPixelOffset As Single) As Boolean

#End Region

#Region "Properties"
    Property PriceScalePosition() As enuPriceScalePosition
    ''' <summary>
    ''' Default property, so for an IOTPicture p the expression p(nZone) reads or writes PlotCaption
    ''' for that zone.
    ''' </summary>
    Default Property PlotCaption(ByVal nPlotArea As enuPCDChartZone) As String
    Property CurrentX() As Single
    Property CurrentY() As Single
    Property DrawMode() As enuPCDDrawMode
    Property LineStyle() As enuLineStyle
    Property LineWidth() As Short
    Property TextAlign() As Integer
    Property FillColor() As Integer
    Property FillStyle() As enuFillStyle
    Property BackColor() As Integer
    Property ForeColor() As Integer
    Property hDC() As Integer
    ReadOnly Property hWnd() As Integer
    Property DrawScale() As Integer
    ''' <summary>
    ''' The graph font is exposed through a Get/Set method pair typed Object instead of a property,
    ''' even though it sits among the properties.
    ''' </summary>
    Function GetGraphFont() As Object
    Sub SetGraphFont(ByVal oFont As Object)
    Property MousePointer() As Integer
    ''' <summary>
    ''' Parameterized property that holds one Integer value per enuPCDPalette index.
    ''' </summary>
    Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Integer
    Property PriceMagnet() As Boolean
    Property UseClip() As Boolean
    ReadOnly Property LeftTBO() As Integer
    ReadOnly Property RightTBO() As Integer
#End Region

    ''' <summary>
    ''' Returns an Integer that Texture takes as lTextureId. Its transparent color is an Integer,
    ''' unlike the Object that DrawBitmap takes.
    ''' </summary>
    Function LoadTexture(ByVal sPath As String, ByVal nBitmapPixelSize As Short, ByVal lTransparentColor As Integer) As Integer
    Sub Texture(ByVal lTextureId As Integer, ByVal lColor As Integer, ByVal fTU1 As Single, ByVal fTV1 As Single, ByVal fTU2 As Single, ByVal fTV2 As Single, ByVal fOffsetX As Single, ByVal fOffsetY As Single, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single)

    'Double buffering
    Function CreateBuffer(ByVal oGraph As IOTGraph, ByVal lZOrder As enuZOrder, ByVal sDescription As String) As Integer
    ''' <summary>
    ''' DestroyBuffer, EnableBuffer, ClearBuffer, DrawBuffer and DrawBufferEx all take the Integer
    ''' handle that CreateBuffer returns. EnableBuffer also takes a scale number.
    ''' </summary>
    Sub DestroyBuffer(ByVal lHandle As Integer)
    Sub EnableBuffer(ByVal lHandle As Integer, ByVal bEnable As Boolean, ByVal lScale As Integer)
    Sub ClearBuffer(ByVal lHandle As Integer)
    Sub DrawBuffer(ByVal lHandle As Integer)
    ''' <summary>
    ''' Each start/count pair selects a range of vertices, lines or arcs to draw from the buffer.
    ''' All six of these values are Integer.
    ''' </summary>
    Sub DrawBufferEx(ByVal lHandle As Integer, ByVal lDrawStartVertex As Integer, ByVal lDrawNumVertices As Integer, ByVal lDrawStartLine As Integer, ByVal lDrawNumLines As Integer, ByVal nDrawStartArc As Integer, ByVal nDrawNumArcs As Integer)

    'User scales
    Function CreateUserDevScale(ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer
    Function CreateUserDevScaleEx(ByVal bLog As Boolean, ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer   'UserScaleX = Log(UserX), UserScaleY = Log(UserY), DevX and DevWidth must be normalized
    ''' <summary>
    ''' Returns a scale number like the other create functions, without any rectangles to supply.
    ''' </summary>
    Function Create3DIdentityScale() As Integer
    ''' <summary>
    ''' Takes a scale number and a point. bIncludeBorder is passed in to decide how the area's edge
    ''' is treated.
    ''' </summary>
    Function WithinArea(ByVal nScale As Integer, ByVal fX As Single, ByVal fY As Single, ByVal bIncludeBorder As Boolean) As Boolean
    ReadOnly Property UserScales(ByVal nScale As Integer) As TypeUserScale
    ''' <summary>
    ''' bConvertToMonitorCoordinates picks the direction of the conversion, and the adjusted point
    ''' comes back through the two ByRef outputs.
    ''' </summary>
    Sub ScaleScreenCoordinates(ByVal bConvertToMonitorCoordinates As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXAdjusted As Single, ByRef fYAdjusted As Single)
    Sub AsyncSetFocus(ByVal lWndLostFocus As Integer)
    Sub SetCrossHairs(ByVal bVisible As Boolean, ByVal lX As Integer)

    Property BufferDrawing() As Boolean

    ''' <summary>
    ''' oCallerPlot is ByRef, so the implementation can replace the caller's plot reference.
    ''' </summary>
    Sub RecalcChart(ByVal nRecalc As enuRecalcChart, ByRef oCallerPlot As IOTSystemPlotEx)

#Region "API Compatibility Properties"
    ReadOnly Property API() As Boolean
    ReadOnly Property OnePixelSizeX() As Single
    ReadOnly Property OnePixelSizeY() As Single
#End Region

End Interface
