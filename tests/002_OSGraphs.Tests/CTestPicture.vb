''' <summary>
''' A chart picture for the tests: user and device coordinates are the same, Line calls are kept in
''' Lines, other drawing does nothing, and no default settings are stored.
''' </summary>
Friend Class CTestPicture
    Implements IOTPicture

    ''' <summary>
    ''' Each entry holds five values: the flags (widened from Short), x1, y1, x2 and y2, in call
    ''' order. Width and colour are not kept.
    ''' </summary>
    Public ReadOnly Lines As New List(Of Single())

    ''' <summary>
    ''' Because every coordinate conversion here is the identity, the recorded points are the raw
    ''' user values the caller passed. For example, Line(0, 1, 2, 3, 4, w, c) records {0, 1, 2, 3,
    ''' 4}.
    ''' </summary>
    Public Sub Line(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lWidth As Int32, ByVal lColor As Int32) Implements IOTPicture.Line
        Lines.Add(New Single() {nFlags, fX1, fY1, fX2, fY2})
    End Sub
    ''' <summary>
    ''' LineIntoMargin, PolyLine and PolyLineIntoMargin record nothing, so only plain Line calls
    ''' appear in Lines.
    ''' </summary>
    Public Sub LineIntoMargin(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Int32) Implements IOTPicture.LineIntoMargin
    End Sub
    Public Sub PolyLine(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Int32, ByVal lColor As Int32) Implements IOTPicture.PolyLine
    End Sub
    Public Sub PolyLineIntoMargin(ByRef afArrXCoord() As Single, ByRef afArrYCoord() As Single, ByVal lNumPoints As Int32, ByVal lColor As Int32) Implements IOTPicture.PolyLineIntoMargin
    End Sub
    ''' <summary>
    ''' Text output is discarded, so only line segments can be inspected after drawing.
    ''' </summary>
    Public Sub Text(ByVal sText As String, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal Color As Object, ByVal Font As Object, ByVal Format As enuTextFormat) Implements IOTPicture.Text
    End Sub
    ''' <summary>
    ''' Return Nothing in a Single function gives 0, so every text width and height measured here is
    ''' zero.
    ''' </summary>
    Public Function TextWidth(ByVal sText As String) As Single Implements IOTPicture.TextWidth
        Return Nothing
    End Function
    Public Function TextWidthEx(ByVal sText As String, ByVal oFont As Object) As Single Implements IOTPicture.TextWidthEx
        Return Nothing
    End Function
    Public Function TextHeight(ByVal sText As String) As Single Implements IOTPicture.TextHeight
        Return Nothing
    End Function
    Public Function TextHeightEx(ByVal sText As String, ByVal oFont As Object) As Single Implements IOTPicture.TextHeightEx
        Return Nothing
    End Function
    ''' <summary>
    ''' Signals, bitmaps, shapes, textures and buffer drawing are all no-ops.
    ''' </summary>
    Public Sub DrawSignal(ByVal nSignal As enuSignals, ByVal fX As Single, ByVal fY As Single) Implements IOTPicture.DrawSignal
    End Sub
    Public Sub DrawBitmap(ByVal oPicture As Object, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal TransparentColor As Object) Implements IOTPicture.DrawBitmap
    End Sub
    ''' <summary>
    ''' All four axis conversions return their input unchanged, and the scale handle is ignored.
    ''' </summary>
    Public Function XDevToUser(ByVal fDevX As Single, ByVal nScale As Int32) As Single Implements IOTPicture.XDevToUser
        Return fDevX
    End Function
    Public Function YDevToUser(ByVal fDevY As Single, ByVal nScale As Int32) As Single Implements IOTPicture.YDevToUser
        Return fDevY
    End Function
    Public Function XUserToDev(ByVal fUserX As Single, ByVal nScale As Int32) As Single Implements IOTPicture.XUserToDev
        Return fUserX
    End Function
    Public Function YUserToDev(ByVal fUserY As Single, ByVal nScale As Int32) As Single Implements IOTPicture.YUserToDev
        Return fUserY
    End Function
    ''' <summary>
    ''' Both point conversions copy x and y across and report success for every input. The
    ''' price-magnet flag has no effect.
    ''' </summary>
    Public Function PointDevToUser(ByVal fDevX As Single, ByVal fDevY As Single, ByRef fUserX As Single, ByRef fUserY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Int32) As Boolean Implements IOTPicture.PointDevToUser
        fUserX = fDevX : fUserY = fDevY : Return True
    End Function
    Public Function PointUserToDev(ByVal fUserX As Single, ByVal fUserY As Single, ByRef fDevX As Single, ByRef fDevY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Int32) As Boolean Implements IOTPicture.PointUserToDev
        fDevX = fUserX : fDevY = fUserY : Return True
    End Function
    ''' <summary>
    ''' Return Nothing in a Boolean function gives False, so every point reports as not visible.
    ''' </summary>
    Public Function PointVisible(ByVal fX As Single, ByVal fY As Single, ByVal nScale As Int32) As Boolean Implements IOTPicture.PointVisible
        Return Nothing
    End Function
    Public Sub Refresh() Implements IOTPicture.Refresh
    End Sub
    ''' <summary>
    ''' CreateScale and GetScale return a scale handle of 0 for every zone.
    ''' SetChartAreaUserScaleFrom returns False.
    ''' </summary>
    Public Function CreateScale(ByVal nGraphZone As enuPCDChartZone, ByVal fOriX As Single, ByVal fOriY As Single, ByVal fExtX As Single, ByVal fExtY As Single) As Int32 Implements IOTPicture.CreateScale
        Return Nothing
    End Function
    Public Function SetChartAreaUserScaleFrom(ByVal nGraphZone As enuPCDChartZone, ByVal nFromScale As Int32) As Boolean Implements IOTPicture.SetChartAreaUserScaleFrom
        Return Nothing
    End Function
    Public Sub DestroyScale(ByVal nScale As Int32) Implements IOTPicture.DestroyScale
    End Sub
    ''' <summary>
    ''' The ByRef outputs are left as the caller passed them, so scale origin and size come back
    ''' unchanged.
    ''' </summary>
    Public Sub GetScaleInfo(ByVal nScale As Int32, ByVal bUserScale As Boolean, ByRef fOriginX As Single, ByRef fOriginY As Single, ByRef fWidth As Single, ByRef fHeight As Single) Implements IOTPicture.GetScaleInfo
    End Sub
    Public Function GetScale(ByVal nGraphZone As enuPCDChartZone) As Int32 Implements IOTPicture.GetScale
        Return Nothing
    End Function
    ''' <summary>
    ''' Graph change, selection and cancel notifications are ignored.
    ''' </summary>
    Public Sub GraphChange(ByRef oGraph As IOTGraph) Implements IOTPicture.GraphChange
    End Sub
    Public Sub GraphSelChange(ByRef oGraph As IOTGraph) Implements IOTPicture.GraphSelChange
    End Sub
    Public Sub CancelGraph(ByVal oGraph As IOTGraph) Implements IOTPicture.CancelGraph
    End Sub
    ''' <summary>
    ''' Always reports that no defaults exist and leaves oSettings as passed.
    ''' </summary>
    Public Function GetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean Implements IOTPicture.GetDefaultSettings
        Return False
    End Function
    ''' <summary>
    ''' The settings are discarded and False is returned, so a later GetDefaultSettings still finds
    ''' nothing.
    ''' </summary>
    Public Function SetDefaultSettings(ByVal nGraphType As enuGraphType, ByRef oSettings As Object) As Boolean Implements IOTPicture.SetDefaultSettings
        Return Nothing
    End Function
    Public Sub Triangle(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single, ByVal lLineColor As Integer, ByVal lFillColor As Integer) Implements IOTPicture.Triangle
    End Sub
    Public Sub Polygon(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Int32, ByVal lLineColor As Int32, ByVal lFillColor As Int32) Implements IOTPicture.Polygon
    End Sub
    Public Sub Ellipse(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal lLineColor As Int32, ByVal lFillColor As Int32, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements IOTPicture.Ellipse
    End Sub
    Public Sub SineWave(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fAmplitude As Single, ByVal fFrequency As Single, ByVal lLyneStyle As enuLineStyle, ByVal lLineColor As Int32, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements IOTPicture.SineWave
    End Sub
    Public Sub Arc(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fStartAngle As Single, ByVal fSweepAngle As Single, ByVal lLineColor As Int32, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements IOTPicture.Arc
    End Sub
    ''' <summary>
    ''' Every plot gets the default enuPCDChartZone value (the zero member), whatever its caption or
    ''' plot type.
    ''' </summary>
    Public Function GetPlotArea(ByVal sCaption As String, ByVal nPlotType As enuPlotType) As enuPCDChartZone Implements IOTPicture.GetPlotArea
        Return Nothing
    End Function
    Public Sub ReleasePlotArea(ByVal nPlotArea As enuPCDChartZone) Implements IOTPicture.ReleasePlotArea
    End Sub
    Public Sub PolyLineWithColors(ByRef afArrXCoord() As Single, ByRef afYCoord() As Single, ByVal lNumPoints As Int32, ByRef anArrColors() As Integer) Implements IOTPicture.PolyLineWithColors
    End Sub
    Public Sub VerticalMarker(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Int32) Implements IOTPicture.VerticalMarker
    End Sub
    ''' <summary>
    ''' ClipText draws nothing. Clip returns False for every call.
    ''' </summary>
    Public Sub ClipText(ByVal fX As Single, ByVal fY As Single, ByVal nOption As Int32, ByVal fLeft As Single, ByVal fRight As Single, ByVal fTop As Single, ByVal fBottom As Single, ByVal sText As String, ByVal lColor As Int32, ByRef oFont As Object) Implements IOTPicture.ClipText
    End Sub
    Public Function Clip(ByVal nChartZone As enuPCDChartZone, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fHPixelOffset As Single, ByVal fVPixelOffset As Single) As Boolean Implements IOTPicture.Clip
        Return Nothing
    End Function
    ''' <summary>
    ''' Auto-implemented properties like this one store what is set and return it on the next get.
    ''' They do not change any drawing here.
    ''' </summary>
    Public Property PriceScalePosition As enuPriceScalePosition Implements IOTPicture.PriceScalePosition
    ''' <summary>
    ''' The default-indexed caption returns Nothing for every area, and setting it has no effect.
    ''' </summary>
    Public Default Property PlotCaption(ByVal nPlotArea As enuPCDChartZone) As String Implements IOTPicture.PlotCaption
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property
    Public Property CurrentX As Single Implements IOTPicture.CurrentX
    Public Property CurrentY As Single Implements IOTPicture.CurrentY
    Public Property DrawMode As enuPCDDrawMode Implements IOTPicture.DrawMode
    Public Property LineStyle As enuLineStyle Implements IOTPicture.LineStyle
    Public Property LineWidth As Short Implements IOTPicture.LineWidth
    Public Property TextAlign As Int32 Implements IOTPicture.TextAlign
    Public Property FillColor As Int32 Implements IOTPicture.FillColor
    Public Property FillStyle As enuFillStyle Implements IOTPicture.FillStyle
    Public Property BackColor As Int32 Implements IOTPicture.BackColor
    Public Property ForeColor As Int32 Implements IOTPicture.ForeColor
    Public Property hDC As Int32 Implements IOTPicture.hDC
    ''' <summary>
    ''' hWnd has no setter, so it always reads 0.
    ''' </summary>
    Public ReadOnly Property hWnd As Int32 Implements IOTPicture.hWnd
    Public Property DrawScale As Int32 Implements IOTPicture.DrawScale
    ''' <summary>
    ''' GetGraphFont returns Nothing, and setting or resetting the font does nothing.
    ''' </summary>
    Public Function GetGraphFont() As Object Implements IOTPicture.GetGraphFont
        Return Nothing
    End Function
    Public Sub ResetGraphFont(ByVal oFont As Object) Implements IOTPicture.ResetGraphFont
    End Sub
    Public Sub SetGraphFont(ByVal oFont As Object) Implements IOTPicture.SetGraphFont
    End Sub
    Public Property MousePointer As Int32 Implements IOTPicture.MousePointer
    ''' <summary>
    ''' Every palette index reads 0, and setting one has no effect.
    ''' </summary>
    Public Property Palette(ByVal nPaletteIndex As enuPCDPalette) As Int32 Implements IOTPicture.Palette
        Get
            Return 0
        End Get
        Set(value As Int32)
        End Set
    End Property
    Public Property PriceMagnet As Boolean Implements IOTPicture.PriceMagnet
    Public Property UseClip As Boolean Implements IOTPicture.UseClip
    ''' <summary>
    ''' LeftTBO and RightTBO have no setters, so the visible range always reads 0 to 0.
    ''' </summary>
    Public ReadOnly Property LeftTBO As Int32 Implements IOTPicture.LeftTBO
    Public ReadOnly Property RightTBO As Int32 Implements IOTPicture.RightTBO
    ''' <summary>
    ''' LoadTexture returns texture id 0. Texture drawing does nothing.
    ''' </summary>
    Public Function LoadTexture(ByVal sPath As String, ByVal nBitmapPixelSize As Short, ByVal lTransparentColor As Int32) As Int32 Implements IOTPicture.LoadTexture
        Return Nothing
    End Function
    Public Sub Texture(ByVal lTextureId As Int32, ByVal lColor As Int32, ByVal fTU1 As Single, ByVal fTV1 As Single, ByVal fTU2 As Single, ByVal fTV2 As Single, ByVal fOffsetX As Single, ByVal fOffsetY As Single, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements IOTPicture.Texture
    End Sub
    ''' <summary>
    ''' Every buffer gets handle 0. Destroying, enabling, clearing and drawing buffers then do
    ''' nothing.
    ''' </summary>
    Public Function CreateBuffer(ByVal oGraph As IOTGraph, ByVal lZOrder As enuZOrder, ByVal sDescription As String) As Int32 Implements IOTPicture.CreateBuffer
        Return Nothing
    End Function
    Public Sub DestroyBuffer(ByVal lHandle As Int32) Implements IOTPicture.DestroyBuffer
    End Sub
    Public Sub EnableBuffer(ByVal lHandle As Int32, ByVal bEnable As Boolean, ByVal lScale As Int32) Implements IOTPicture.EnableBuffer
    End Sub
    Public Sub ClearBuffer(ByVal lHandle As Int32) Implements IOTPicture.ClearBuffer
    End Sub
    Public Sub DrawBuffer(ByVal lHandle As Int32) Implements IOTPicture.DrawBuffer
    End Sub
    Public Sub DrawBufferEx(ByVal lHandle As Int32, ByVal lDrawStartVertex As Int32, ByVal lDrawNumVertices As Int32, ByVal lDrawStartLine As Int32, ByVal lDrawNumLines As Int32, ByVal nDrawStartArc As Int32, ByVal nDrawNumArcs As Int32) Implements IOTPicture.DrawBufferEx
    End Sub
    ''' <summary>
    ''' Both scale constructors and Create3DIdentityScale return handle 0 and keep no scale.
    ''' </summary>
    Public Function CreateUserDevScale(ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Int32 Implements IOTPicture.CreateUserDevScale
        Return Nothing
    End Function
    Public Function CreateUserDevScaleEx(ByVal bLog As Boolean, ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Int32 Implements IOTPicture.CreateUserDevScaleEx
        Return Nothing
    End Function
    Public Function Create3DIdentityScale() As Int32 Implements IOTPicture.Create3DIdentityScale
        Return Nothing
    End Function
    ''' <summary>
    ''' WithinArea returns False for every point and scale.
    ''' </summary>
    Public Function WithinArea(ByVal nScale As Int32, ByVal fX As Single, ByVal fY As Single, ByVal bIncludeBorder As Boolean) As Boolean Implements IOTPicture.WithinArea
        Return Nothing
    End Function
    ''' <summary>
    ''' Every scale index returns the default value of TypeUserScale.
    ''' </summary>
    Public ReadOnly Property UserScales(ByVal nScale As Int32) As TypeUserScale Implements IOTPicture.UserScales
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' The adjusted coordinates are left as passed; the input point is not copied into them.
    ''' </summary>
    Public Sub ScaleScreenCoordinates(ByVal bConvertToMonitorCoordinates As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXAdjusted As Single, ByRef fYAdjusted As Single) Implements IOTPicture.ScaleScreenCoordinates
    End Sub
    ''' <summary>
    ''' Focus and crosshair requests are ignored.
    ''' </summary>
    Public Sub AsyncSetFocus(ByVal lWndLostFocus As Int32) Implements IOTPicture.AsyncSetFocus
    End Sub
    Public Sub SetCrossHairs(ByVal bVisible As Boolean, ByVal lX As Int32) Implements IOTPicture.SetCrossHairs
    End Sub
    Public Property BufferDrawing As Boolean Implements IOTPicture.BufferDrawing
    ''' <summary>
    ''' Recalculation requests from plots are ignored, so no chart refresh follows.
    ''' </summary>
    Public Sub RecalcChart(ByVal nRecalc As enuRecalcChart, ByRef oCallerPlot As IOTSystemPlotEx) Implements IOTPicture.RecalcChart
    End Sub
    ''' <summary>
    ''' These read-only properties have no setters. They keep their type defaults: API is False and
    ''' both one-pixel sizes are 0.
    ''' </summary>
    Public ReadOnly Property API As Boolean Implements IOTPicture.API
    Public ReadOnly Property OnePixelSizeX As Single Implements IOTPicture.OnePixelSizeX
    Public ReadOnly Property OnePixelSizeY As Single Implements IOTPicture.OnePixelSizeY
End Class
