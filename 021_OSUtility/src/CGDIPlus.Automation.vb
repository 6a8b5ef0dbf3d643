' Implements the graph-manager and display-manager interfaces of CGDIPlus. Graphs are registered
' in a sorted list and initialized with this object as both their manager and their picture; they
' then call the drawing methods here, which record lines, strings, polylines, polygons, textures,
' arcs and other shapes into growable per-buffer arrays instead of painting at once. Buffers and
' user/device scales are integer handles indexing matBuffers and matScales, where slot 0 of each
' is reserved (default buffer, surface-wide scale), buffer 1 serves non-buffered drawing, and
' freed slots are reused. A graph creates a buffer, selects it with EnableBuffer so later
' primitives land in mnActiveBuffer under the chosen scale, records its shapes, and calls
' DrawBuffer so RenderEx paints it in z-order. Colors arrive as 00BBGGRR integers and pass through
' ReverseColor plus an opaque alpha byte before reaching GDI+.
#Region ""
Imports System.Runtime.InteropServices
Imports EldeLin
#End Region

Partial Public Class CGDIPlus

#Region "Graph manager"

    ''' <summary>
    ''' Stores the graph as both key and value of mcolGraphs, so the SortedList orders graphs with
    ''' its default comparer and Add throws if the same graph is added twice. Initialize receives
    ''' this object for the first two arguments because CGDIPlus implements both IOTGraphManager and
    ''' IOTPicture, which is how the graph later reaches the Line, Text and buffer methods.
    ''' </summary>
    Private Sub AddGraph(ByVal oGraph As EldeLin.IOTGraph, ByVal nChartZone As EldeLin.enuPCDChartZone) Implements EldeLin.IOTGraphManager.AddGraph

        'Add graph to the graph manager. 
        mcolGraphs.Add(oGraph, oGraph)

        'Initialize the graph
        oGraph.Initialize(Me, Me, Nothing)

    End Sub

    ''' <summary>
    ''' vGraph selects one of three modes: Nothing removes every graph, a numeric value is a
    ''' zero-based position in the list's sorted order, and anything else is the graph object
    ''' itself. In every mode the graph is terminated before it leaves the collection, so it can
    ''' still release its own buffers and scales through this object while it is being removed.
    ''' </summary>
    Private Sub DeleteGraph(ByRef vGraph As Object) Implements EldeLin.IOTGraphManager.DeleteGraph

        Dim oGraph As EldeLin.IOTGraph
        Dim nGraph As Integer

        'Check arguments
        If mcolGraphs Is Nothing Then Exit Sub

        If (vGraph Is Nothing) Then
            ' Every graph is terminated inside the enumeration and the list is replaced afterwards
            ' instead of removing entries one by one, because removing from a SortedList while
            ' enumerating its Values would invalidate the enumerator.
            For Each oGraph In mcolGraphs.Values
                TerminateGraphObj(oGraph)
            Next oGraph
            'Empty the collection
            mcolGraphs = New SortedList
            Exit Sub
        End If


        ' IsNumeric also accepts numeric strings, so "2" and 2 both select the third graph in
        ' sorted order; a position outside 0..Count-1 makes GetByIndex throw before anything is
        ' terminated.
        If IsNumeric(vGraph) Then
            'Delete graph from the collection
            nGraph = CInt(vGraph)
            'If it doesn't exist you'll get an error.
            oGraph = mcolGraphs.GetByIndex(nGraph)
            TerminateGraphObj(oGraph)
            ' RemoveAt uses the same position that GetByIndex read, so the terminated graph is
            ' exactly the one removed.
            mcolGraphs.RemoveAt(nGraph)
            Exit Sub
        End If

        'Delete graph object itself from the collection
        oGraph = vGraph
        ' Terminate runs before the lookup, so a graph that is not in the list is still terminated
        ' while SortedList.Remove leaves the collection unchanged.
        TerminateGraphObj(oGraph)
        mcolGraphs.Remove(oGraph)

    End Sub

    ''' <summary>
    ''' All three deletion paths of DeleteGraph go through this helper, so any extra teardown for a
    ''' graph belongs here.
    ''' </summary>
    Private Sub TerminateGraphObj(ByVal oGraph As EldeLin.IOTGraph)

        oGraph.Terminate()

    End Sub

    Private Function CreateSystemPlot(ByVal oDP As EldeLin.IOTDP, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal sCaption As String, ByVal sName As String, ByVal nPlotType As EldeLin.enuPlotType, ByVal sProgID As String, ByVal oChild As Object) As EldeLin.IOTSystemPlotEx Implements EldeLin.IOTGraphManager.CreateSystemPlot
        Err.Raise(-2147467263, "CGDI.IOTGraphManager_CreateSystemPlot", "Automation error: not implemented.")
    End Function
    Private Sub DeleteSystemPlot(ByVal oSystemPlot As EldeLin.IOTSystemPlotEx) Implements EldeLin.IOTGraphManager.DeleteSystemPlot
        Err.Raise(-2147467263, "CGDI.IOTGraphManager_DeleteSystemPlot", "Automation error: not implemented.")
    End Sub

    Private ReadOnly Property SelectedGraph() As EldeLin.IOTGraph Implements EldeLin.IOTGraphManager.SelectedGraph
        Get
            Err.Raise(-2147467263, "CGDI.IOTGraphManager_SelectedGraph (Get)", "Automation error: not implemented.")
        End Get
    End Property

    ''' <summary>
    ''' The graph manager hands out itself as the picture, so graphs that ask the manager for its
    ''' picture draw into the same buffers this class renders.
    ''' </summary>
    Private ReadOnly Property OTPicture() As EldeLin.IOTPicture Implements EldeLin.IOTGraphManager.OTPicture
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Only stored and returned; Initialize sets it to enuGraphModeNone and nothing else in these
    ''' methods reads it.
    ''' </summary>
    Private Property GraphMode() As EldeLin.enuPCDGraphMode Implements EldeLin.IOTGraphManager.GraphMode
        Get
            Return mnGraphMode
        End Get
        Set(ByVal Value As EldeLin.enuPCDGraphMode)
            mnGraphMode = Value
        End Set
    End Property

#End Region

#Region "Display manager"

    Private ReadOnly Property API() As Boolean Implements EldeLin.IOTPicture.API
        Get
            'This is an API based
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Render rebuilds the default buffer by asking every graph to Draw again and then paints all
    ''' drawable buffers, so this is a full redraw rather than a repaint of recorded primitives.
    ''' </summary>
    Private Sub Refresh() Implements EldeLin.IOTPicture.Refresh
        'Redraw all elements
        Render()
    End Sub

    Private Function CreateUserDevScale(ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer Implements EldeLin.IOTPicture.CreateUserDevScale
        ' The linear form of CreateUserDevScaleEx; the handle it returns is shared with that
        ' method and freed with DestroyScale.
        Return CreateUserDevScaleEx(False, fDevX, fDevY, fDevWidth, fDevHeight, fUserX, fUserY, fUserWidth, fUserHeight)
    End Function

    ''' <summary>
    ''' Returns a scale handle indexing matScales. Slot 0 holds the surface scale filled by Resize,
    ''' so the search starts at 1 and an nScale of 0 after the loop means no free slot was found.
    ''' </summary>
    Private Function CreateUserDevScaleEx(ByVal bLog As Boolean, ByVal fDevX As Single, ByVal fDevY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fUserWidth As Single, ByVal fUserHeight As Single) As Integer Implements EldeLin.IOTPicture.CreateUserDevScaleEx
        Dim nScale As Integer
        Dim nI As Integer

        'Find first zero length slot in scale array
        For nI = 1 To mnNumScales - 1
            If matScales(nI).bUsed = False Then
                nScale = nI
                Exit For
            End If
        Next nI

        'If we didn't find a free slot, resize the array
        If nScale = 0 Then
            ' The first unused index becomes the handle and the array grows to twice its size plus
            ' ten. Example: after Initialize mnNumScales is 1, so the first call finds no free
            ' slot, returns handle 1 and grows the array to 12 entries; handles 2 to 11 are then
            ' found free by later calls.
            nScale = mnNumScales
            mnNumScales = (mnNumScales * 2) + 10
            ReDim Preserve matScales(mnNumScales - 1)
        End If


        With matScales(nScale)
            'Avoid nasty divisions by zero
            If fDevWidth = 0 Then fDevWidth = 1
            ' Zero extents are replaced by 1 because the width and height become divisors when
            ' coordinates are converted (DrawSignal divides user width by device width, for
            ' instance).
            If fDevHeight = 0 Then fDevHeight = 1

            If fUserWidth = 0 Then fUserWidth = 1
            If fUserHeight = 0 Then fUserHeight = 1

            'Translate
            .bUsed = True
            .bLogScale = bLog
            .tDevScale.fOriginX = fDevX
            ' The device rectangle is stored by its bottom edge with a negated height, flipping
            ' the vertical direction relative to the top-left rectangle passed in. Example: fDevY
            ' = 10 and fDevHeight = 100 store origin Y 110 and height -100.
            .tDevScale.fOriginY = fDevY + fDevHeight
            .tDevScale.fWidth = fDevWidth
            .tDevScale.fHeight = -fDevHeight
            .tUserScale.fOriginX = fUserX
            .tUserScale.fOriginY = fUserY
            .tUserScale.fWidth = fUserWidth
            .tUserScale.fHeight = fUserHeight
        End With


        Return nScale
    End Function
    ''' <summary>
    ''' Handle 0 and handles beyond the array are ignored, so the surface scale can never be
    ''' released. A freed slot keeps its old numbers but is picked up again by the next
    ''' CreateUserDevScaleEx; the array itself never shrinks.
    ''' </summary>
    Private Sub DestroyScale(ByVal nScale As Integer) Implements EldeLin.IOTPicture.DestroyScale
        'Check if the scale is within the allowed range
        If (nScale <= 0 Or nScale >= mnNumScales) Then Exit Sub
        'delete the scale.
        matScales(nScale).bUsed = False

    End Sub

    ''' <summary>
    ''' Buffers 0 and 1 are marked used by Initialize, so the first buffer created gets handle 2.
    ''' When none is free the array grows from n to 2n+10 entries (2 becomes 14) and the old count
    ''' becomes the new handle.
    ''' </summary>
    Private Function CreateBuffer(ByVal oGraph As EldeLin.IOTGraph, ByVal nZOrder As EldeLin.enuZOrder, ByVal sDescription As String) As Integer Implements EldeLin.IOTPicture.CreateBuffer
        Dim nBuffer As Integer
        Dim nI As Integer

        'Find first free slot in buffer array
        For nI = 1 To mnNumBuffers - 1
            If Not matBuffers(nI).bUsed Then
                nBuffer = nI
                Exit For
            End If
        Next nI

        'If we didn't find a free slot, resize the array
        If nBuffer = 0 Then
            nBuffer = mnNumBuffers
            mnNumBuffers = (mnNumBuffers * 2) + 10
            ReDim Preserve matBuffers(mnNumBuffers - 1)
        End If

        'Set up new buffer
        matBuffers(nBuffer).sName = sDescription
        ' The z-order decides when RenderEx paints this buffer: it loops z-orders 0 through 3 and
        ' paints matching buffers in handle order within each.
        matBuffers(nBuffer).nZOrder = nZOrder
        matBuffers(nBuffer).bUsed = True
        ' Scale 0 (the whole surface) is used until EnableBuffer assigns another scale to this
        ' buffer.
        matBuffers(nBuffer).nScale = 0

        'Clear the newly allocated buffer
        ClearBuffer(nBuffer)

        'Return buffer handle
        Return nBuffer
    End Function

    ''' <summary>
    ''' Clearing first disposes the fonts owned by recorded strings and clip texts; marking the slot
    ''' unused then lets CreateBuffer hand the same handle out again.
    ''' </summary>
    Private Sub DestroyBuffer(ByVal nHandle As Integer) Implements EldeLin.IOTPicture.DestroyBuffer
        'Clear and deallocate the buffer associated with the passed handle
        'Check if the handle is within the allowed range
        If (nHandle <= 0) Then Exit Sub

        'Clear and mark the buffer as free
        ClearBuffer(nHandle)
        matBuffers(nHandle).bUsed = False
        matBuffers(nHandle).sName = ""

    End Sub

    ''' <summary>
    ''' Resets every primitive list of the buffer to zero items and a one-element array, and turns
    ''' drawing off so RenderEx skips the buffer until DrawBuffer or DrawBufferEx is called again.
    ''' Both the default buffer before each render and buffer 1 before each non-buffered Line or
    ''' Text go through here.
    ''' </summary>
    Private Sub ClearBuffer(ByVal nHandle As Integer) Implements EldeLin.IOTPicture.ClearBuffer
        Dim nI As Integer

        With matBuffers(nHandle)
            'Clear lines
            .nNumLines = 0
            .nDrawNumLines = 0
            .nDrawStartLine = 0
            ' With the capacity at 0 the next Line call grows the line array to 100 entries, since
            ' capacity is checked against nMaxNumLines, not the array length.
            .nMaxNumLines = 0
            ReDim .atLines(1 - 1)

            .nNumPolyLines = 0
            .nNumPolyLinesColor = 0

            ReDim .atPolyLines(1 - 1)
            ReDim .atPolyLinesColors(1 - 1)


            'Clear strings
            For nI = 0 To .nNumStrings - 1
                ' Text clones a font for each string, so the buffer owns these fonts and disposes
                ' them here; this must run before nNumStrings is reset, because the loop bound is
                ' that count.
                .atStrings(nI).oFont.Dispose()
            Next nI

            .nNumStrings = 0
            .nDrawNumStrings = 0
            .nDrawStartString = 0
            .nMaxNumStrings = 0
            ReDim .atStrings(1 - 1)


            .nNumTextures = 0
            ReDim .atTextures(1 - 1)

            'Clear polygons
            .nNumPolygons = 0
            ReDim .atPolygons(1 - 1)

            'Clear ellipses
            .nNumEllipses = 0
            ReDim .atEllipses(1 - 1)

            'Clear sine waves
            .nNumSineWaves = 0
            ReDim .atSineWaves(1 - 1)

            'Clear arcs
            .nNumArcs = 0
            .nDrawStartArc = 0
            .nDrawNumArcs = 0
            ReDim .atArcs(1 - 1)

            'Clear clip text
            For nI = 0 To .nNumText - 1
                ' ClipText also stores a cloned font per entry, released here for the same reason
                ' as the strings above.
                .atClipText(nI).oFont.Dispose()
            Next nI

            .nNumText = 0
            ReDim .atClipText(1 - 1)

            'Disable drawing buffer
            .bDraw = False
        End With

    End Sub

    ''' <summary>
    ''' Selects the buffer that later primitives are recorded into. PolyLine, PolyLineWithColors,
    ''' Texture, Polygon, ClipText, Ellipse, SineWave and Arc always write to mnActiveBuffer, while
    ''' Line and Text do so only while BufferDrawing is True.
    ''' </summary>
    Private Sub EnableBuffer(ByVal nHandle As Integer, ByVal bEnable As Boolean, ByVal nScale As Integer) Implements EldeLin.IOTPicture.EnableBuffer
        If bEnable Then
            'Enable drawing
            mnActiveBuffer = nHandle
            ' Buffer 0 keeps whatever scale it already has; for other buffers the scale handle is
            ' stored per buffer, so every primitive in the buffer is converted with the scale in
            ' force when it is rendered, not when it was recorded.
            If nHandle > 0 Then
                'Set the scale to use when drawing the contents of the buffer
                matBuffers(nHandle).nScale = nScale
            End If
        Else
            'Disable drawing - the default buffer will be used
            mnActiveBuffer = 0
        End If
    End Sub
    ''' <summary>
    ''' Marks the buffer for painting and sets the draw ranges to everything recorded so far. Only
    ''' lines, strings and arcs have ranges; the other kinds are painted in full whenever the buffer
    ''' is drawable. RenderEx turns bDraw off for every buffer before calling the graphs, so a
    ''' buffer shows only if this (or DrawBufferEx) is called again during that pass.
    ''' </summary>
    Private Sub DrawBuffer(ByVal nHandle As Integer) Implements EldeLin.IOTPicture.DrawBuffer
        'Enable drawing now
        With matBuffers(nHandle)
            .bDraw = True
            .nDrawStartLine = 0
            .nDrawNumLines = .nNumLines
            .nDrawStartString = 0
            .nDrawNumStrings = .nNumStrings
            .nDrawStartArc = 0
            .nDrawNumArcs = .nNumArcs
        End With
    End Sub
    ''' <summary>
    ''' Like DrawBuffer but with caller-chosen line and arc ranges; strings keep whatever range they
    ''' had.
    ''' </summary>
    Private Sub DrawBufferEx(ByVal nHandle As Integer, ByVal nDrawStartVertex As Integer, ByVal nDrawNumVertices As Integer, ByVal nDrawStartLine As Integer, ByVal nDrawNumLines As Integer, ByVal nDrawStartArc As Integer, ByVal nDrawNumArcs As Integer) Implements EldeLin.IOTPicture.DrawBufferEx
        'Check if specified lines are within the available range, set to null range otherwise
        With matBuffers(nHandle)
            .bDraw = True
            'Enable drawing now
            .nDrawStartLine = nDrawStartLine
            .nDrawNumLines = nDrawNumLines
            .nDrawStartArc = nDrawStartArc
            .nDrawNumArcs = nDrawNumArcs

            ' The line range must lie within the recorded lines, otherwise it collapses to no
            ' lines. Example: with 10 lines, start 8 and count 3 give a last index of 10, which
            ' exceeds 9, so nothing from the line list is drawn.
            If nDrawStartLine < 0 Or nDrawNumLines < 0 Or nDrawStartLine + nDrawNumLines - 1 > .nNumLines - 1 Then
                .nDrawStartLine = 0
                .nDrawNumLines = 0
            End If
        End With
    End Sub
    ''' <summary>
    ''' The visibility and X position are kept so RenderEx can raise DrawCrosshairs again with the
    ''' same values after each full render; the event is also raised now so listeners update at
    ''' once.
    ''' </summary>
    Private Sub SetCrossHairs(ByVal bVisible As Boolean, ByVal nX As Integer) Implements EldeLin.IOTPicture.SetCrossHairs


        'Enable/disable the crosshairs
        mbCrosshairsVisible = bVisible
        mnCrosshairsX = nX

        RaiseEvent DrawCrosshairs(mbCrosshairsVisible, mnCrosshairsX, Nothing)

    End Sub
    ''' <summary>
    ''' nFlags B records a box outline and BF a filled box between the two corners; other values
    ''' record a plain line. In non-buffered mode buffer 1 is cleared first, so it holds exactly
    ''' this one line, which is painted immediately.
    ''' </summary>
    Private Sub Line(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal nWidth As Integer, ByVal nColor As Integer) Implements EldeLin.IOTPicture.Line
        Dim nBuffer As Integer
        Dim oColor As System.Drawing.Color

        'Find buffer handle to use
        If mbBufferDrawing Then

            'Line drawing into graph buffer
            nBuffer = mnActiveBuffer
        Else
            'Line drawing directly on screen
            'Use the default non-buffered drawing buffer
            nBuffer = mnNonBufferedBuffer

            'Clear the non-buffered drawing buffer
            ClearBuffer(nBuffer)
        End If
        'Calculate the color and add alpha (GDI+ uses the high order byte for alpha)
        nColor = ReverseColor(nColor) Or &HFF000000
        oColor = System.Drawing.Color.FromArgb(nColor)
        With matBuffers(nBuffer)
            'ATTENTION: Lines are specified with 2 points.
            If .nNumLines >= .nMaxNumLines Then
                'Increase line buffer size if necessary
                .nMaxNumLines = (.nMaxNumLines * 2) + 100
                ' Capacity grows from c to 2c+100, so 0, 100, 300, 700 lines; growing only when
                ' full keeps ReDim Preserve from copying the array on every call.
                ReDim Preserve .atLines(.nMaxNumLines - 1)
            End If

            'Add line to the buffer
            .nNumLines = .nNumLines + 1
            With .atLines(.nNumLines - 1)
                .fX1 = fX1
                .fY1 = fY1
                .fX2 = fX2
                .fY2 = fY2
                .oColor = oColor
                ' The current LineStyle and draw mode are captured per line, so changing them
                ' later does not alter lines already recorded.
                .nLineStyle = mnLineStyle
                .nLineWidth = nWidth
                .nFlags = nFlags
                ' Lines recorded while DrawMode is enuDrawNot are painted by DrawPrimitiveLines
                ' with ControlPaint.DrawReversibleLine on the surface instead of the pen.
                .bXOR = (mnDrawMode = EldeLin.enuPCDDrawMode.enuDrawNot)
            End With
        End With


        If Not mbBufferDrawing Then
            'Draw lines into non-buffer mode buffer
            'Draw this line if we are not in buffer drawing mode
            With matBuffers(nBuffer)
                .bDraw = True
                ' Buffer 1 never gets a scale of its own from EnableBuffer, so it borrows the
                ' active buffer's scale to place this line in the same coordinates as the buffered
                ' drawing.
                .nScale = matBuffers(mnActiveBuffer).nScale 'Use the scale last used for other drawing operations
                .nDrawStartLine = 0
                .nDrawNumLines = matBuffers(nBuffer).nNumLines
            End With
            ' Only buffer 1 is painted here; the line stays recorded until the next non-buffered
            ' Line or Text clears the buffer.
            DrawPrimitiveLines(nBuffer, moGraphics)
        End If

    End Sub
    Private Sub LineIntoMargin(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal nColor As Integer) Implements EldeLin.IOTPicture.LineIntoMargin
        ' A width of 0 is passed on to the pen when the line is painted; everything else matches
        ' Line, including immediate drawing in non-buffered mode.
        Line(nFlags, fX1, fY1, fX2, fY2, 0, nColor)
    End Sub
    ''' <summary>
    ''' Margins are not clipped here, so this draws as PolyLine does, as LineIntoMargin draws as Line.
    ''' </summary>
    Private Sub PolyLineIntoMargin(ByRef afCoorX() As Single, ByRef afCoorY() As Single, ByVal nNumPoints As Integer, ByVal nColor As Integer) Implements EldeLin.IOTPicture.PolyLineIntoMargin
        PolyLine(afCoorX, afCoorY, nNumPoints, nColor)
    End Sub
    ''' <summary>
    ''' Always records into the active buffer and never paints immediately, whatever BufferDrawing
    ''' says. Each point carries its own color; DrawPrimitiveLinesWithColors splits every segment at
    ''' its midpoint, so a point's color covers the half segments on both sides of it.
    ''' </summary>
    Private Sub PolyLineWithColors(ByRef afCoorX() As Single, ByRef afCoorY() As Single, ByVal nNumPoints As Integer, ByRef anColors() As Integer) Implements EldeLin.IOTPicture.PolyLineWithColors
        'Draw line, only draw points specified
        If nNumPoints <= 1 Then Exit Sub
        'Add polyline to the buffer
        With matBuffers(mnActiveBuffer)
            .nNumPolyLinesColor = .nNumPolyLinesColor + 1

            'Increase polyline array size if necessary
            ReDim Preserve .atPolyLinesColors(.nNumPolyLinesColor - 1)

            'Add new polyline
            Dim nNewLine As Integer
            Dim nI As Integer

            nNewLine = .nNumPolyLinesColor - 1
            .atPolyLinesColors(nNewLine).afX = New Single(nNumPoints - 1) {}
            .atPolyLinesColors(nNewLine).afY = New Single(nNumPoints - 1) {}
            .atPolyLinesColors(nNewLine).aoLineColor = New System.Drawing.Color(nNumPoints - 1) {}

            .atPolyLinesColors(nNewLine).nNumPoints = nNumPoints
            .atPolyLinesColors(nNewLine).nLineStyle = mnLineStyle

            With .atPolyLinesColors(nNewLine)
                For nI = 0 To nNumPoints - 1
                    .afX(nI) = afCoorX(nI)
                    .afY(nI) = afCoorY(nI)
                    ' Points and colors are copied element by element, so the caller may reuse its
                    ' arrays afterwards; all three arrays must hold at least nNumPoints entries or
                    ' the copy throws.
                    .aoLineColor(nI) = System.Drawing.Color.FromArgb(ReverseColor(anColors(nI)) Or &HFF000000)
                Next nI
            End With
        End With

    End Sub

    ''' <summary>
    ''' Records a single-color polyline into the active buffer only, with the current LineStyle
    ''' captured now; it is painted in user coordinates converted through the buffer's scale when
    ''' the buffer renders.
    ''' </summary>
    Private Sub PolyLine(ByRef afCoorX() As Single, ByRef afCoorY() As Single, ByVal nNumPoints As Integer, ByVal nColor As Integer) Implements EldeLin.IOTPicture.PolyLine

        'Draw line, only draw points specified
        If nNumPoints <= 1 Then Exit Sub
        'Add polyline to the buffer
        With matBuffers(mnActiveBuffer)
            .nNumPolyLines = .nNumPolyLines + 1

            'Increase polyline array size if necessary
            ReDim Preserve .atPolyLines(.nNumPolyLines - 1)

            'Add new polyline
            Dim nNewLine As Integer
            Dim nI As Integer

            nNewLine = .nNumPolyLines - 1
            ' Fresh arrays sized to nNumPoints are filled from the caller's arrays, so later
            ' changes by the caller do not affect the recorded polyline, unlike Polygon, which
            ' keeps the caller's arrays.
            .atPolyLines(nNewLine).afX = New Single(nNumPoints - 1) {}
            .atPolyLines(nNewLine).afY = New Single(nNumPoints - 1) {}
            .atPolyLines(nNewLine).nNumPoints = nNumPoints
            .atPolyLines(nNewLine).oLineColor = System.Drawing.Color.FromArgb(ReverseColor(nColor) Or &HFF000000)
            .atPolyLines(nNewLine).nLineStyle = mnLineStyle
            With .atPolyLines(nNewLine)
                For nI = 0 To nNumPoints - 1
                    .afX(nI) = afCoorX(nI)
                    .afY(nI) = afCoorY(nI)
                Next nI
            End With
        End With

    End Sub
    ''' <summary>
    ''' Follows the same routing as Line: into the active buffer when BufferDrawing is True,
    ''' otherwise into a freshly cleared buffer 1 painted at once. A zero fWidth or fHeight makes
    ''' DrawPrimitiveText draw at the point; otherwise the text is laid out in that width and
    ''' height.
    ''' </summary>
    Private Sub Text(ByVal sText As String, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal oColor As Object, ByVal oFont As Object, ByVal nFormat As EldeLin.enuTextFormat) Implements EldeLin.IOTPicture.Text
        Dim nBuffer As Integer
        If mbBufferDrawing Then
            'Text is drawn into graph buffer
            nBuffer = mnActiveBuffer
        Else
            'Text is drawn directly on screen
            'Use the default non-buffered drawing buffer
            nBuffer = mnNonBufferedBuffer

            'Clear the non-buffered drawing buffer
            ClearBuffer(nBuffer)
        End If
        'Draw text in architecture buffer, increase buffer if necessary
        With matBuffers(nBuffer)
            ' String capacity grows from c to 2c+5, so 0, 5, 15, 35 entries.
            If .nNumStrings >= .nMaxNumStrings Then
                'Increase string buffer if necessary
                .nMaxNumStrings = (.nMaxNumStrings * 2) + 5
                ReDim Preserve .atStrings(.nMaxNumStrings - 1)
            End If
            'Add graph object
            .nNumStrings = .nNumStrings + 1

            'Set new graph properties
            With .atStrings(.nNumStrings - 1)
                .sText = sText
                .fX = fX
                .fY = fY
                .fWidth = fWidth
                .fHeight = fHeight
                .nFormat = nFormat

                'Set color
                If oColor Is Nothing Then 'Use black by default
                    ' No color given means black, already in ARGB form, so it skips the byte swap
                    ' applied to numeric colors.
                    .oColor = System.Drawing.Color.Black
                ElseIf IsNumeric(oColor) Then 'For primitive objects only - a color code, GDI|BBGGRR so add alpha
                    'The color was passed as a math expression requiring conversion
                    .oColor = System.Drawing.Color.FromArgb(ReverseColor(CInt(oColor)) Or &HFF000000)
                Else 'For chart or DR tree objects - a color code, as either color reference or a System.Drawing.Color
                    ' Any other object must already be a System.Drawing.Color, otherwise the
                    ' conversion throws after the string slot has been counted.
                    .oColor = CType(oColor, System.Drawing.Color)
                End If

                'Set font
                If oFont Is Nothing Then
                    ' The buffer owns a clone, so ClearBuffer can dispose it without touching
                    ' moFont or the caller's font; this requires moFont to be set, which
                    ' Initialize and SetGraphFont with a Font do.
                    .oFont = moFont.Clone
                Else
                    .oFont = CType(oFont, Font).Clone
                End If
            End With

        End With
        If Not mbBufferDrawing Then
            'Draw text into non-buffer mode buffer
            'Draw this only if we are not in buffer drawing mode
            If Not moGraphics Is Nothing Then
                With matBuffers(nBuffer)
                    .bDraw = True
                    .nScale = matBuffers(mnActiveBuffer).nScale 'Use the scale last used for other drawing operations
                    ' Only the count is set; ClearBuffer has already put the draw start at 0, so
                    ' the range covers the string just added.
                    .nDrawNumStrings = .nNumStrings
                End With
                ' Immediate drawing is skipped while there is no Graphics object; the string then
                ' stays recorded in buffer 1 until the next non-buffered call clears it.
                DrawPrimitiveText(nBuffer, moGraphics)
            End If
        End If

    End Sub

    Private Function TextHeight(ByVal sText As String) As Single Implements EldeLin.IOTPicture.TextHeight
        ' Measures with the current graph font, so the result follows the last SetGraphFont call.
        Return TextHeightEx(sText, moFont)
    End Function

    Private Function TextHeightEx(ByVal sText As String, ByVal vFont As Object) As Single Implements EldeLin.IOTPicture.TextHeightEx
        ' Height and width come from the same MeasureString call, so both include GDI+'s default
        ' padding around the text.
        Return MeasureText(sText, vFont).Height
    End Function

    Private Function TextWidth(ByVal sText As String) As Single Implements EldeLin.IOTPicture.TextWidth
        Return TextWidthEx(sText, moFont)
    End Function

    Private Function TextWidthEx(ByVal sText As String, ByVal vFont As Object) As Single Implements EldeLin.IOTPicture.TextWidthEx
        Return MeasureText(sText, vFont).Width
    End Function

    ''' <summary>
    ''' Measures at origin (0,0) with no layout width, so the text is not wrapped. The Graphics
    ''' comes from moGraphics when set, otherwise one is created from the surface for this call
    ''' only. A font that is not a System.Drawing.Font throws ArgumentException after the Finally
    ''' block has released what was created.
    ''' </summary>
    Private Function MeasureText(ByVal sText As String, ByVal vFont As Object) As System.Drawing.SizeF
        Dim oFont As System.Drawing.Font
        Dim oStringFormat As System.Drawing.StringFormat = StringFormat.GenericDefault
        Dim oSize As System.Drawing.SizeF
        Dim oGraphics As System.Drawing.Graphics

        'Use the graphics object or the surface
        If moGraphics IsNot Nothing Then
            oGraphics = moGraphics
        Else
            oGraphics = moSurface.CreateGraphics
        End If
        Try
            If TypeOf vFont Is System.Drawing.Font Then
                oFont = CType(vFont, System.Drawing.Font)
                oSize = oGraphics.MeasureString(sText, oFont, New System.Drawing.PointF(0, 0), oStringFormat)
            Else
                Throw New ArgumentException("Invalid font type")
            End If
        Finally
            'Done
            oStringFormat.Dispose()

            ' Only a Graphics created here is disposed; moGraphics is shared with rendering and
            ' must stay alive.
            If moGraphics IsNot oGraphics Then
                'we created the local graphics object, so dispose is needed.
                oGraphics.Dispose()
            End If
            oGraphics = Nothing
        End Try

        Return oSize
    End Function

    Private Sub ScaleScreenCoordinates(ByVal bConvertToMonitorCoordinates As Boolean, ByVal fX As Single, ByVal fY As Single, ByRef fXAdjusted As Single, ByRef fYAdjusted As Single) Implements EldeLin.IOTPicture.ScaleScreenCoordinates
        'This exists to provide api/non api compatibility.  This is not needed in cOTGDIPlus
        fXAdjusted = fX
        fYAdjusted = fY

    End Sub
    ''' <summary>
    ''' The old font is disposed before the new one is stored, and a clone is kept so the caller may
    ''' dispose its own font. A non-Font argument leaves moFont Nothing and throws, so a valid font
    ''' must be set again before Text or ClipText are called without a font, or before text is
    ''' measured.
    ''' </summary>
    Private Sub SetGraphFont(ByVal oFont As Object) Implements EldeLin.IOTPicture.SetGraphFont

        If moFont IsNot Nothing Then moFont.Dispose()
        If TypeOf oFont Is System.Drawing.Font Then
            moFont = CType(oFont, Font).Clone()
        Else
            moFont = Nothing
            Throw New ArgumentException("Invalid font type")
        End If
    End Sub

    Private Function GetGraphFont() As Object Implements EldeLin.IOTPicture.GetGraphFont
        Return Nothing

    End Function

    ''' <summary>
    ''' Pairs with GetGraphFont, which hands out no font here, so there is nothing to release.
    ''' </summary>
    Private Sub ResetGraphFont(ByVal oFont As Object) Implements EldeLin.IOTPicture.ResetGraphFont
    End Sub

    Private ReadOnly Property hWnd() As Integer Implements EldeLin.IOTPicture.hWnd
        Get
            ' Reading Control.Handle creates the control's window handle if it does not exist yet.
            Return moSurface.Handle.ToInt32
        End Get
    End Property

    Public ReadOnly Property Surface() As System.Windows.Forms.Control
        Get
            Dim sStackTrace As String = String.Empty

            Try
                ' If the filter accepts an exception it is only logged and the property returns
                ' Nothing.
                Return moSurface

            Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
                modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
            End Try
        End Get
    End Property

    Private Property hDC() As Integer Implements EldeLin.IOTPicture.hDC
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.hDC (Get)")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.hDC (Set)")
        End Set
    End Property

    ''' <summary>
    ''' Decides where Line and Text go: True records into the active buffer for later rendering,
    ''' False paints each call at once through buffer 1. The other primitives ignore this flag.
    ''' </summary>
    Private Property BufferDrawing() As Boolean Implements EldeLin.IOTPicture.BufferDrawing
        Get
            Return mbBufferDrawing
        End Get
        Set(ByVal Value As Boolean)
            mbBufferDrawing = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by Line when a line is recorded; only enuDrawNot changes how the line is painted.
    ''' </summary>
    Private Property DrawMode() As EldeLin.enuPCDDrawMode Implements EldeLin.IOTPicture.DrawMode
        Get
            Return mnDrawMode
        End Get
        Set(ByVal Value As EldeLin.enuPCDDrawMode)
            mnDrawMode = Value
        End Set
    End Property

    Private Property LineStyle() As EldeLin.enuLineStyle Implements EldeLin.IOTPicture.LineStyle
        Get
            Return mnLineStyle
        End Get
        Set(ByVal Value As EldeLin.enuLineStyle)
            ' Values outside the enum's range fall back to solid. The style is captured by Line,
            ' PolyLine, PolyLineWithColors and Arc when they record, and DrawPrimitiveLines
            ' assigns it straight to Pen.DashStyle.
            If Value < EldeLin.enuLineStyle.enuLineStyleSolid Or Value > EldeLin.enuLineStyle.enuLineStyleLast Then
                Value = EldeLin.enuLineStyle.enuLineStyleSolid 'Set to a default value
            End If
            mnLineStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' Textures are cached by path, compared case-insensitively, and the handle is the array index
    ''' plus TEXTUREHANDLEOFFSET. Example: loading "a.bmp" returns 1, loading "A.BMP" again returns
    ''' 1 without reading the file, and a second new path returns 2.
    ''' </summary>
    Private Function LoadTexture(ByVal sPath As String, ByVal nBitmapPixelSize As Short, ByVal nTransparentColor As Integer) As Integer Implements EldeLin.IOTPicture.LoadTexture
        Dim nI As Integer 'Temporary loop variable

        'Search for the specified texture file
        For nI = 0 To mnNumTextures - 1
            If StrComp(matTextures(nI).sPath, sPath, CompareMethod.Text) = 0 Then
                'We've already stored this texture
                LoadTexture = nI + TEXTUREHANDLEOFFSET
                Exit Function
            End If
        Next nI

        'Add new texture to the texture array
        'Dynamically allocate space for texture information
        ReDim Preserve matTextures(mnNumTextures)
        matTextures(mnNumTextures).sPath = sPath
        ' The transparent color is byte-swapped like other colors but masked to 24 bits, so the
        ' stored Color has an alpha of 0.
        matTextures(mnNumTextures).oTransparentColor = System.Drawing.Color.FromArgb(ReverseColor(nTransparentColor) And &HFFFFFF)
        matTextures(mnNumTextures).nBitmapPixelSize = nBitmapPixelSize
        matTextures(mnNumTextures).oImage = Image.FromFile(sPath)
        mnNumTextures = mnNumTextures + 1
        LoadTexture = mnNumTextures - 1 + TEXTUREHANDLEOFFSET

    End Function

    ''' <summary>
    ''' The handle is turned back into an array index by subtracting TEXTUREHANDLEOFFSET. When
    ''' painted, the destination size is the texture-coordinate span times the bitmap pixel size:
    ''' fTU1 0, fTU2 2 and a 16-pixel bitmap give 32 pixels, read from source x (fTU1 + fOffsetX) *
    ''' 16. fX and fY are used as device coordinates without scale conversion.
    ''' </summary>
    Private Sub Texture(ByVal nTextureID As Integer, ByVal nColor As Integer, ByVal fTU1 As Single, ByVal fTV1 As Single, ByVal fTU2 As Single, ByVal fTV2 As Single, ByVal fOffsetX As Single, ByVal fOffsetY As Single, ByVal fX As Single, ByVal fY As Single, ByVal fWidth As Single, ByVal fHeight As Single) Implements EldeLin.IOTPicture.Texture

        'Draw texture - store in texture buffer
        With matBuffers(mnActiveBuffer)
            .nNumTextures = .nNumTextures + 1

            'Increase texture array if necessary
            ReDim Preserve .atTextures(.nNumTextures - 1)

            'Add texture info to texture buffer
            'Fill in texture information
            With .atTextures(.nNumTextures - 1)
                .nTextureID = nTextureID - TEXTUREHANDLEOFFSET
                .fTU1 = fTU1
                .fTV1 = fTV1
                .fTU2 = fTU2
                .fTV2 = fTV2
                .fOffsetX = fOffsetX
                .fOffsetY = fOffsetY
                .fX = fX
                .fY = fY
            End With
        End With
    End Sub

    Private Sub Triangle(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single, ByVal nLineColor As Integer, ByVal nFillColor As Integer) Implements EldeLin.IOTPicture.Triangle
        ' New arrays are built on every call because Polygon keeps references to the arrays it
        ' receives.
        Dim anXcoord As Single() = New Single(2) {}
        Dim anYcoord As Single() = New Single(2) {}

        anXcoord(0) = fX1
        anYcoord(0) = fY1
        anXcoord(1) = fX2
        anYcoord(1) = fY2
        anXcoord(2) = fX3
        anYcoord(2) = fY3
        Polygon(anXcoord, anYcoord, 3, nLineColor, nFillColor)
    End Sub

    ''' <summary>
    ''' Stores references to the caller's arrays rather than copies, so the caller must not change
    ''' them until the buffer is cleared. Only the first nNumPoints entries are drawn: filled with
    ''' the fill color, then outlined, both converted through the buffer's scale.
    ''' </summary>
    Private Sub Polygon(ByRef afXCoord() As Single, ByRef afYCoord() As Single, ByVal nNumPoints As Integer, ByVal nLineColor As Integer, ByVal nFillColor As Integer) Implements EldeLin.IOTPicture.Polygon
        Dim nPolygon As Integer

        'Add new polygon
        With matBuffers(mnActiveBuffer)
            .nNumPolygons = .nNumPolygons + 1
            ReDim Preserve .atPolygons(.nNumPolygons - 1)

            'Add polygon to the buffer
            'Fill in polygon information
            nPolygon = .nNumPolygons - 1
            .atPolygons(nPolygon).oLineColor = System.Drawing.Color.FromArgb(ReverseColor(nLineColor) Or &HFF000000)
            .atPolygons(nPolygon).oFillColor = System.Drawing.Color.FromArgb(ReverseColor(nFillColor) Or &HFF000000)
            .atPolygons(nPolygon).nNumPoints = nNumPoints
            .atPolygons(nPolygon).afX = afXCoord
            .atPolygons(nPolygon).afY = afYCoord
        End With
    End Sub

    'Draw clipped text
    Private Sub ClipText(ByVal fX As Single, ByVal fY As Single, ByVal nOptions As Integer, ByVal fLeft As Single, ByVal fRight As Single, ByVal fTop As Single, ByVal fBottom As Single, ByVal sText As String, ByVal nColor As Integer, ByRef oFont As Object) Implements EldeLin.IOTPicture.ClipText
        'Draw clipped text
        With matBuffers(mnActiveBuffer)
            ' Entries grow one at a time. The clip rectangle is built from edges, e.g. left 10,
            ' right 60, top 5, bottom 25 give (10, 5, 50, 20); DrawClippedText applies it as given
            ' while converting only the text position through the buffer's scale.
            .nNumText = .nNumText + 1
            'Resize text array if necessary
            ReDim Preserve .atClipText(.nNumText - 1)

            'Add text - fill in text information
            With .atClipText(.nNumText - 1)
                'X and Y seem to be top left of text relative to the relaive or screen scale.
                .fX = fX
                .fY = fY
                .sText = sText
                .tClipRect = New System.Drawing.RectangleF(fLeft, fTop, fRight - fLeft, fBottom - fTop)
                .oColor = System.Drawing.Color.FromArgb(ReverseColor(nColor) Or &HFF000000)
                ' A missing font falls back to a clone of moFont, so the buffer always owns a font
                ' it can dispose in ClearBuffer.
                If oFont Is Nothing Then
                    .oFont = moFont.Clone()
                Else
                    .oFont = CType(oFont, Font).Clone()
                End If
            End With
        End With
    End Sub

    Private Sub Ellipse(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal nLineColor As Integer, ByVal nFillColor As Integer, ByVal fXPixelInUserScale As Single, ByVal fYPixelInUserScale As Single, ByRef nCount As Integer) Implements EldeLin.IOTPicture.Ellipse
        'Store the ellipse in the active buffer
        With matBuffers(mnActiveBuffer)
            ' nCount always reports one arc, whatever the ellipse's size.
            nCount = 1 ' amount of arcs drawn

            .nNumEllipses = .nNumEllipses + 1
            ReDim Preserve .atEllipses(.nNumEllipses - 1)
            ' Both colors are stored fully opaque; the pixel-size arguments are not stored.
            With .atEllipses(.nNumEllipses - 1)
                .oLineColor = System.Drawing.Color.FromArgb(ReverseColor(nLineColor) Or &HFF000000)
                .oFillColor = System.Drawing.Color.FromArgb(ReverseColor(nFillColor) Or &HFF000000)
                .fLeft = fLeft
                .fTop = fTop
                .fRight = fRight
                .fBottom = fBottom
            End With
        End With
    End Sub

#Region "Not done"

    Private Sub SineWave(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fAmplitude As Single, ByVal fFrequency As Single, ByVal lLyneStyle As EldeLin.enuLineStyle, ByVal nLineColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements EldeLin.IOTPicture.SineWave
        'Store the sine wave in the active buffer
        With matBuffers(mnActiveBuffer)
            ' Each sine wave records its own line style from the argument instead of the current
            ' LineStyle, and nCount is always 1.
            nCount = 1 ' amount of arcs drawn
            .nNumSineWaves = .nNumSineWaves + 1
            ReDim Preserve .atSineWaves(.nNumSineWaves - 1)
            With .atSineWaves(.nNumSineWaves - 1)
                .oLineColor = System.Drawing.Color.FromArgb(ReverseColor(nLineColor) Or &HFF000000)
                .nLineStyle = lLyneStyle
                .fLeft = fLeft
                .fTop = fTop
                .fRight = fRight
                .fBottom = fBottom
                .fAmplitude = fAmplitude
                .fFrequency = fFrequency
            End With
        End With
    End Sub

    ''' <summary>
    ''' Arcs are painted from the range set by DrawBuffer or DrawBufferEx; when painted, the two
    ''' corners are converted through the buffer's scale and swapped as needed so the bounding box
    ''' has a positive width and height.
    ''' </summary>
    Private Sub Arc(ByVal fLeft As Single, ByVal fTop As Single, ByVal fRight As Single, ByVal fBottom As Single, ByVal fStartAngle As Single, ByVal fEndingAngle As Single, ByVal nLineColor As Integer, ByVal fXOnePixelInUserScale As Single, ByVal fYOnePixelInUserScale As Single, ByRef nCount As Integer) Implements EldeLin.IOTPicture.Arc
        With matBuffers(mnActiveBuffer)
            ' Like Ellipse and SineWave, one recorded entry is reported through nCount.
            nCount = 1 ' amount of arcs drawn
            .nNumArcs = .nNumArcs + 1
            ReDim Preserve .atArcs(.nNumArcs - 1)
            With .atArcs(.nNumArcs - 1)
                .oLineColor = System.Drawing.Color.FromArgb(ReverseColor(nLineColor) Or &HFF000000)
                .nLineStyle = mnLineStyle
                .fLeft = fLeft
                .fTop = fTop
                .fRight = fRight
                .fBottom = fBottom
                .fStartingAngle = fStartAngle
                .fEndingAngle = fEndingAngle
            End With
        End With

    End Sub

#End Region

    ''' <summary>
    ''' Draws a signal marker centered on (fX, fY) in the active buffer's user coordinates, sized
    ''' four screen pixels from center to edge whatever the zoom. The marker is built from Triangle
    ''' or Line calls, so it follows their routing.
    ''' </summary>
    Private Sub DrawSignal(ByVal nSignal As EldeLin.enuSignals, ByVal fX As Single, ByVal fY As Single) Implements EldeLin.IOTPicture.DrawSignal
        Dim fDevX As Single 'Draw half width in device coordinates
        Dim fDevY As Single 'Draw half width in device coordinates
        Dim nScale As Integer 'Scale use for drawing
        'Calculate draw radius in device scale
        nScale = matBuffers(mnActiveBuffer).nScale
        ' A destroyed scale slot falls back to raw pixel units, so the marker is still drawn, only
        ' without conversion.
        If matScales(nScale).bUsed Then
            'Conversion from distance in compatible pixels to distance in screen scale
            fDevX = 4 * mfOnePixelSizeX * matScales(nScale).tUserScale.fWidth / matScales(nScale).tDevScale.fWidth
            fDevY = 4 * mfOnePixelSizeY * matScales(nScale).tUserScale.fHeight / matScales(nScale).tDevScale.fHeight
        Else
            'Use compatible pixels
            fDevX = 4 * mfOnePixelSizeX
            fDevY = 4 * mfOnePixelSizeY
        End If
        'Draw different signals
        'DISPLAY_SIGNAL_UP_TRIANGLES
        Select Case nSignal
            Case EldeLin.enuSignals.enuSignalsLong
                ' Up triangle: base corners at fY + fDevY and apex at fY - fDevY. The colors
                ' already carry the alpha byte, which ReverseColor keeps and the Or in Polygon
                ' sets again.
                Triangle(fX - fDevX, fY + fDevY, fX, fY - fDevY, fX + fDevX, fY + fDevY, vbBlack Or &HFF000000, &HC000 Or &HFF000000)
                'DISPLAY_SIGNAL_DOWN_TRIANGLES
            Case EldeLin.enuSignals.enuSignalsShort
                Triangle(fX - fDevX, fY - fDevY, fX + fDevX, fY - fDevY, fX, fY + fDevY, vbBlack Or &HFF000000, vbRed Or &HFF000000)
                'DISPLAY_SIGNAL_UP_TRIANGLES_FILLED
            Case EldeLin.enuSignals.enuSignalsReinforcingLong
                Triangle(fX - fDevX, fY + fDevY, fX, fY - fDevY, fX + fDevX, fY + fDevY, &HC000 Or &HFF000000, vbWhite Or &HFF000000)
                'DISPLAY_SIGNAL_DOWN_TRIANGLES_FILLED
            Case EldeLin.enuSignals.enuSignalsReinforcingShort
                Triangle(fX - fDevX, fY - fDevY, fX + fDevX, fY - fDevY, fX, fY + fDevY, vbRed Or &HFF000000, vbWhite Or &HFF000000)
                'DISPLAY_SIGNAL_X
            Case EldeLin.enuSignals.enuSignalsExit
                ' The exit marker is three quarters of the normal size, drawn as a filled box
                ' followed by a black outline over the same corners.
                fDevX = fDevX * 3 / 4
                fDevY = fDevY * 3 / 4
                Line(EldeLin.enuLineFlags.BF, fX - fDevX, fY - fDevY, fX + fDevX, fY + fDevY, 0, &H808000 Or &HFF000000)
                Line(EldeLin.enuLineFlags.B, fX - fDevX, fY - fDevY, fX + fDevX, fY + fDevY, 0, vbBlack Or &HFF000000)
                'DISPLAY_SIGNAL_UP_ARROWS
            Case EldeLin.enuSignals.enuSignalsTradingLong
                ' Up arrow: a vertical shaft plus two heads meeting at fY - fDevY, spread two
                ' thirds of the half-width to each side.
                Line(0, fX, fY - fDevY, fX, fY + fDevY, 0, &HC000 Or &HFF000000)
                Line(0, fX - fDevX * 2 / 3, fY, fX, fY - fDevY, 0, &HC000 Or &HFF000000)
                Line(0, fX + fDevX * 2 / 3, fY, fX, fY - fDevY, 0, &HC000 Or &HFF000000)
                'DISPLAY_SIGNAL_DOWN_ARROWS
            Case EldeLin.enuSignals.enuSignalsTradingShort
                ' Down arrow mirrors the up arrow, with both heads meeting at fY + fDevY.
                Line(0, fX, fY - fDevY, fX, fY + fDevY, 0, vbRed Or &HFF000000)
                Line(0, fX - fDevX * 2 / 3, fY, fX, fY + fDevY, 0, vbRed Or &HFF000000)
                Line(0, fX + fDevX * 2 / 3, fY, fX, fY + fDevY, 0, vbRed Or &HFF000000)
        End Select

    End Sub

#Region "Synchronous functions - for keyboard, messaging and timeout"

#Region "Base synchronous functions"

    Private Sub AsyncSetFocus(ByVal lWndLostFocus As Integer) Implements EldeLin.IOTPicture.AsyncSetFocus
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.AsyncSetFocus")
    End Sub

    Private Property BackColor() As Integer Implements EldeLin.IOTPicture.BackColor
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.BackColor")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.BackColor")
        End Set
    End Property

    Private Sub CancelGraph(ByVal oGraph As EldeLin.IOTGraph) Implements EldeLin.IOTPicture.CancelGraph
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.CancelGraph")
    End Sub

    Private Function Create3DIdentityScale() As Integer Implements EldeLin.IOTPicture.Create3DIdentityScale
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.Create3DIdentityScale")
    End Function

    Public Function SetChartAreaUserScaleFrom(ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal nFromScale As Integer) As Boolean Implements EldeLin.IOTPicture.SetChartAreaUserScaleFrom
        Dim sStackTrace As String = String.Empty

        Try
            ' The exception reaches the caller unless modOTError.FilterNativeException accepts it;
            ' then it is logged and the function returns False, the default Boolean.
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.SetChartAreaUserScaleFrom")

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try
    End Function

    Private Function CreateScale(ByVal nGraphZone As EldeLin.enuPCDChartZone, ByVal fOriX As Single, ByVal fOriY As Single, ByVal fExtX As Single, ByVal fExtY As Single) As Integer Implements EldeLin.IOTPicture.CreateScale
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.CreateScale")
    End Function

    Private Property CurrentX() As Single Implements EldeLin.IOTPicture.CurrentX
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.CurrentX")
        End Get
        Set(ByVal Value As Single)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.CurrentX")
        End Set
    End Property

    Private Property CurrentY() As Single Implements EldeLin.IOTPicture.CurrentY
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.CurrentY")
        End Get
        Set(ByVal Value As Single)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.CurrentY")
        End Set
    End Property

    Private Sub DrawBitmap(ByVal oPicture As Object, ByVal fX As Single, ByVal fY As Single, ByVal Width As Single, ByVal Height As Single, ByVal TransparentColor As Object) Implements EldeLin.IOTPicture.DrawBitmap
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.DrawBitmap")
    End Sub

    Private Property DrawScale() As Integer Implements EldeLin.IOTPicture.DrawScale
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.DrawScale")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.DrawScale")
        End Set
    End Property

    Private Property FillColor() As Integer Implements EldeLin.IOTPicture.FillColor
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.FillColor")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.FillColor")
        End Set
    End Property

    Private Property FillStyle() As EldeLin.enuFillStyle Implements EldeLin.IOTPicture.FillStyle
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.FillStyle")
        End Get
        Set(ByVal Value As EldeLin.enuFillStyle)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.FillStyle")
        End Set
    End Property

    Private Property ForeColor() As Integer Implements EldeLin.IOTPicture.ForeColor
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.ForeColor")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.ForeColor")
        End Set
    End Property

    Private Function GetDefaultSettings(ByVal nGraphType As EldeLin.enuGraphType, ByRef oSettings As Object) As Boolean Implements EldeLin.IOTPicture.GetDefaultSettings
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.GetDefaultSettings")
    End Function

    Private Function GetPlotArea(ByVal sCaption As String, ByVal nPlotType As EldeLin.enuPlotType) As EldeLin.enuPCDChartZone Implements EldeLin.IOTPicture.GetPlotArea
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.GetPlotArea")
    End Function

    Private Function GetScale(ByVal nGraphZone As EldeLin.enuPCDChartZone) As Integer Implements EldeLin.IOTPicture.GetScale
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.GetScale")
    End Function

    Private Sub GetScaleInfo(ByVal nScale As Integer, ByVal bUserScale As Boolean, ByRef fOriginX As Single, ByRef fOriginY As Single, ByRef fWidth As Single, ByRef fHeight As Single) Implements EldeLin.IOTPicture.GetScaleInfo
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.GetScaleInfo")
    End Sub

#Region "UserScales handling"

    'GDIScales.bas
    Private ReadOnly Property UserScales(ByVal nScale As Integer) As EldeLin.TypeUserScale Implements EldeLin.IOTPicture.UserScales
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.UserScales")
        End Get
    End Property

#End Region

    Private Function WithinArea(ByVal nScale As Integer, ByVal fX As Single, ByVal fY As Single, ByVal bIncludeBorder As Boolean) As Boolean Implements EldeLin.IOTPicture.WithinArea
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.WithinArea")
    End Function

    Private Sub GraphChange(ByRef oGraph As EldeLin.IOTGraph) Implements EldeLin.IOTPicture.GraphChange
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.GraphChange")
    End Sub

    Private Sub GraphSelChange(ByRef oGraph As EldeLin.IOTGraph) Implements EldeLin.IOTPicture.GraphSelChange
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.GraphSelChange")
    End Sub

    Private ReadOnly Property LeftTBO() As Integer Implements EldeLin.IOTPicture.LeftTBO
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.LeftTBO")
        End Get
    End Property

    Private Property LineWidth() As Short Implements EldeLin.IOTPicture.LineWidth
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.LineWidth")
        End Get
        Set(ByVal Value As Short)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.LineWidth")
        End Set
    End Property

    Private Property MousePointer() As Integer Implements EldeLin.IOTPicture.MousePointer
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.MousePointer")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.MousePointer")
        End Set
    End Property

#Region "Pallette storage functions"

    Private Property Palette(ByVal nPaletteIndex As EldeLin.enuPCDPalette) As Integer Implements EldeLin.IOTPicture.Palette
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.Palette")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.Palette")
        End Set
    End Property

#End Region

#Region "Plot Captions"

    Private Property PlotCaption(ByVal nPlotArea As EldeLin.enuPCDChartZone) As String Implements EldeLin.IOTPicture.PlotCaption
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PlotCaption")
        End Get
        Set(ByVal Value As String)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PlotCaption")
        End Set
    End Property

#End Region

    Private Function PointDevToUser(ByVal fDevX As Single, ByVal fDevY As Single, ByRef fUserX As Single, ByRef fUserY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean Implements EldeLin.IOTPicture.PointDevToUser
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PointDevToUser")
    End Function

    Private Function PointUserToDev(ByVal fUserX As Single, ByVal fUserY As Single, ByRef fDevX As Single, ByRef fDevY As Single, ByVal bPriceMagnet As Boolean, ByVal nScale As Integer) As Boolean Implements EldeLin.IOTPicture.PointUserToDev
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PointUserToDev")
    End Function

    Private Function PointVisible(ByVal fX As Single, ByVal fY As Single, ByVal nScale As Integer) As Boolean Implements EldeLin.IOTPicture.PointVisible
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PointVisible")
    End Function

    Private Property PriceMagnet() As Boolean Implements EldeLin.IOTPicture.PriceMagnet
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PriceMagnet")
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PriceMagnet")
        End Set
    End Property

    Private Property PriceScalePosition() As EldeLin.enuPriceScalePosition Implements EldeLin.IOTPicture.PriceScalePosition
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PriceScalePosition")
        End Get
        Set(ByVal Value As EldeLin.enuPriceScalePosition)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.PriceScalePosition")
        End Set
    End Property

    Private Sub RecalcChart(ByVal nRecalc As EldeLin.enuRecalcChart, ByRef oCallerPlot As EldeLin.IOTSystemPlotEx) Implements EldeLin.IOTPicture.RecalcChart
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.RecalcChart")
    End Sub

    Private Sub ReleasePlotArea(ByVal nPlotArea As EldeLin.enuPCDChartZone) Implements EldeLin.IOTPicture.ReleasePlotArea
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.ReleasePlotArea")
    End Sub

    Private ReadOnly Property RightTBO() As Integer Implements EldeLin.IOTPicture.RightTBO
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.RightTBO")
        End Get
    End Property

    Private Function SetDefaultSettings(ByVal nGraphType As EldeLin.enuGraphType, ByRef oSettings As Object) As Boolean Implements EldeLin.IOTPicture.SetDefaultSettings
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.SetDefaultSettings")
    End Function

    Private Property TextAlign() As Integer Implements EldeLin.IOTPicture.TextAlign
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.TextAlign")
        End Get
        Set(ByVal Value As Integer)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.TextAlign")
        End Set
    End Property

    Private Property UseClip() As Boolean Implements EldeLin.IOTPicture.UseClip
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.UseClip")
        End Get
        Set(ByVal Value As Boolean)
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.UseClip")
        End Set
    End Property

    Private Sub VerticalMarker(ByVal nFlags As Short, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal lColor As Integer) Implements EldeLin.IOTPicture.VerticalMarker
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.VerticalMarker")
    End Sub

    Private Function XDevToUser(ByVal fDevX As Single, ByVal nScale As Integer) As Single Implements EldeLin.IOTPicture.XDevToUser
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.XDevToUser")
    End Function

    Private Function XUserToDev(ByVal fUserX As Single, ByVal nScale As Integer) As Single Implements EldeLin.IOTPicture.XUserToDev
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.XUserToDev")
    End Function

    Private Function YDevToUser(ByVal fDevY As Single, ByVal nScale As Integer) As Single Implements EldeLin.IOTPicture.YDevToUser
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.YDevToUser")
    End Function

    Private Function YUserToDev(ByVal fUserY As Single, ByVal nScale As Integer) As Single Implements EldeLin.IOTPicture.YUserToDev
        Throw New NotImplementedException("CGDIPlus does not support IOTPicture.YUserToDev")
    End Function

    Public Function Clip(ByVal nChartZone As EldeLin.enuPCDChartZone, ByVal fUserX As Single, ByVal fUserY As Single, ByVal fDevWidth As Single, ByVal fDevHeight As Single, ByVal fHPixelOffset As Single, ByVal fVPixelOffset As Single) As Boolean Implements EldeLin.IOTPicture.Clip
        Dim sStackTrace As String = String.Empty

        Try
            ' Same pattern as SetChartAreaUserScaleFrom: a filtered exception is logged and the
            ' call returns False.
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.Clip")
        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try

    End Function

#Region "Global Variables"

    Private ReadOnly Property OnePixelSizeX() As Single Implements EldeLin.IOTPicture.OnePixelSizeX
        Get
            ' The pixel sizes themselves live in mfOnePixelSizeX and mfOnePixelSizeY, set to 1 by
            ' Initialize and read by DrawSignal.
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.OnePixelSizeX")
        End Get
    End Property

    Private ReadOnly Property OnePixelSizeY() As Single Implements EldeLin.IOTPicture.OnePixelSizeY
        Get
            Throw New NotImplementedException("CGDIPlus does not support IOTPicture.OnePixelSizeY")
        End Get
    End Property

#End Region

#End Region

#End Region

#End Region

End Class
