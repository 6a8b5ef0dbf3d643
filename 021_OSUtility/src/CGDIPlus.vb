#Region ""
Imports System.Math
Imports EldeLin
#End Region

' Useful info: http://msdn.microsoft.com/en-us/library/system.drawing.imaging(VS.85).aspx
Partial Public Class CGDIPlus
    Implements EldeLin.IOTPicture 'Display manager
    Implements EldeLin.IOTGraphManager 'Graph manager

#Region "GDI header items"

#Region "Types"

    'Drawing buffers
    Private Structure TypeDrawBuffer 'Drawing buffer type
        'Buffer id
        Dim sName As String 'Buffer name
        ''' <summary>
        ''' Buffers are painted in rising z-order, and RenderEx only visits z-orders 0 to 3.
        ''' </summary>
        Dim nZOrder As EldeLin.enuZOrder
        ''' <summary>
        ''' A buffer with bUsed False is a free slot that CreateBuffer may hand out again.
        ''' </summary>
        Dim bUsed As Boolean
        ''' <summary>
        ''' DisableBuffers clears this at the start of each render. Only buffers that DrawBuffer
        ''' or DrawBufferEx set again are painted.
        ''' </summary>
        Dim bDraw As Boolean
        ''' <summary>
        ''' Index into matScales used to convert this buffer's coordinates to device
        ''' coordinates.
        ''' </summary>
        Dim nScale As Integer

        'Lines
        Dim nMaxNumLines As Integer 'Maximum number of lines the buffer can hold
        ''' <summary>
        ''' nMaxNumLines is the capacity of atLines. nNumLines is how many of those entries hold
        ''' lines.
        ''' </summary>
        Dim nNumLines As Integer 'Currently hold number of lines
        ''' <summary>
        ''' Lines, strings and arcs are painted only in the window from the start index for the
        ''' given count. The other primitive kinds always paint every stored entry.
        ''' </summary>
        Dim nDrawStartLine As Integer 'Drawing buffer draw info:  first line
        Dim nDrawNumLines As Integer ' Drawing buffer draw info:  number of lines
        Dim atLines() As TypeLineBuffer 'Lines to draw

        'Strings
        Dim nMaxNumStrings As Integer 'Maximum number of strings the buffer can hold
        Dim nNumStrings As Integer 'Currently hold number of strings
        Dim nDrawStartString As Integer 'Drawing buffer draw info:  first GString
        Dim nDrawNumStrings As Integer ' Drawing buffer draw info:  number of GStrings
        Dim atStrings() As TypeTextBuffer 'Strings to draw

        'Textures
        Dim nNumTextures As Integer 'Current number of textures
        ''' <summary>
        ''' For textures, polylines, polygons, ellipses, sine waves, arcs and clip text, the
        ''' array grows by one slot per add. Its length therefore matches the count once
        ''' anything is stored.
        ''' </summary>
        Dim atTextures() As TypeTextureBuffer 'Textures to draw

        'Polylines
        Dim nNumPolyLines As Integer 'Currently hold number of PolyLines
        Dim atPolyLines() As TypePolyLineBuffer 'PolyLines to draw

        'PolylinesColors
        Dim nNumPolyLinesColor As Integer
        Dim atPolyLinesColors() As TypePolyLineWithColorsBuffer

        'Polygons
        Dim nNumPolygons As Integer
        Dim atPolygons() As TypePolygonBuffer

        'Ellipses
        Dim nNumEllipses As Integer
        Dim atEllipses() As TypeEllipseBuffer

        'SineWaves
        Dim nNumSineWaves As Integer
        Dim atSineWaves() As TypeSineWaveBuffer

        'Arcs
        Dim nDrawStartArc As Integer
        Dim nDrawNumArcs As Integer
        Dim nNumArcs As Integer
        Dim atArcs() As TypeArcBuffer

        'ClipText
        Dim nNumText As Integer
        Dim atClipText() As TypeClipTextBuffer

        '*******************************
        'ALL MEMBERS SHOULD BE CLEARABLE
        '*******************************

    End Structure

#End Region

#Region "Module level variables"

    'GDI.bas
    'Scale handling
    Private mnNumScales As Integer 'Number of user scales
    ''' <summary>
    ''' Slot 0 always maps the whole surface one to one (see Resize). Slots from 1 up are handed
    ''' out by CreateUserDevScaleEx.
    ''' </summary>
    Private matScales() As EldeLin.TypeUserScale 'User scales

    'Buffer handling
    Private mnNumBuffers As Integer 'Number of drawing buffers
    ''' <summary>
    ''' Slot 0 is the default buffer and slot 1 the non-buffered buffer. CreateBuffer never
    ''' returns 0, and it skips 1 while 1 is marked used.
    ''' </summary>
    Private matBuffers() As TypeDrawBuffer 'Drawing buffers
    ''' <summary>
    ''' In non-buffer mode, Line and Text empty this buffer, add their one primitive and paint
    ''' it at once.
    ''' </summary>
    Private mnNonBufferedBuffer As Integer 'Buffer to draw primitives into in non-buffer mode
    ''' <summary>
    ''' Line and Text use this buffer only when mbBufferDrawing is True. Polylines, polygons,
    ''' textures, arcs, ellipses, sine waves and clip text always go here.
    ''' </summary>
    Private mnActiveBuffer As Integer 'Current buffer to draw primitives into
    Private mbBufferDrawing As Boolean 'Buffer drawing indicator
    Private mnDrawMode As EldeLin.enuPCDDrawMode 'Current draw mode
    Private mnLineStyle As EldeLin.enuLineStyle 'Line drawing style
    Private moFont As System.Drawing.Font = Nothing

    'Textures
    Private mnNumTextures As Integer 'Number of textures
    ''' <summary>
    ''' Texture handles are matTextures indexes plus this, so no valid handle is 0.
    ''' </summary>
    Private Const TEXTUREHANDLEOFFSET As Integer = 1
    ' Colours as 00BBGGRR, the form the drawing methods take.
    Private Const vbBlack As Integer = &H0
    Private Const vbRed As Integer = &HFF
    Private Const vbWhite As Integer = &HFFFFFF

    'Crosshairs
    Private mbCrosshairsVisible As Boolean 'Cross hairs visible indicator
    ''' <summary>
    ''' Passed unchanged through the DrawCrosshairs event. This class does not draw the
    ''' crosshairs itself.
    ''' </summary>
    Private mnCrosshairsX As Integer 'Cross hair X user coordinate

    'Screen status
    Private mfOnePixelSizeX As Single 'Relative size of one pixel in horizontal direction
    Private mfOnePixelSizeY As Single 'Relative size of one pixel in vertical direction

    'CGDI.bas
    Private mnGraphMode As EldeLin.enuPCDGraphMode
#End Region

#End Region

    ''' <summary>
    ''' The graph object itself is the key, so enumeration follows the SortedList key order.
    ''' That order decides the order in which graphs draw and receive input.
    ''' </summary>
    Private mcolGraphs As SortedList 'All graphs
    Private moSurface As System.Windows.Forms.Control
    ''' <summary>
    ''' Set while RenderEx runs, so a render requested during a render returns without drawing.
    ''' </summary>
    Private mbRendering As Boolean 'Recursion detector
    ''' <summary>
    ''' Supplied from outside through GraphicsObject and never disposed here. While it is
    ''' Nothing, RenderEx only invalidates the surface.
    ''' </summary>
    Private moGraphics As System.Drawing.Graphics
    ''' <summary>
    ''' Duration of the last complete render in milliseconds. It is shown on the next render
    ''' when gbDebug is set.
    ''' </summary>
    Private mdRenderTime As Double

    ''' <summary>
    ''' Not raised when RenderEx returns early or is called with bDraw False.
    ''' </summary>
    Event RenderComplete()
    ''' <summary>
    ''' The third argument is ByRef, but RenderEx and SetCrossHairs pass Nothing, so any value a
    ''' handler sets is discarded.
    ''' </summary>
    Event DrawCrosshairs(ByVal bCrosshairVisible As Boolean, ByVal nCrosshairX As Integer, ByRef bValueBarVisible As Boolean)

    ''' <summary>
    ''' Sets up scale 0, the default and non-buffered buffers and the graph list. Every other
    ''' member indexes these arrays, so this must run first.
    ''' </summary>
    Public Sub Initialize(ByVal oPicture As System.Windows.Forms.Control)
        Dim sStackTrace As String = String.Empty

        Try

            mnNumScales = 1
            ' Keeps only slot 0, which Resize fills below.
            ReDim Preserve matScales(1 - 1)

            'Initialize default buffer
            mnNumBuffers = 2
            ReDim matBuffers(mnNumBuffers - 1)

            matBuffers(0).sName = "Default buffer"
            matBuffers(0).nZOrder = EldeLin.enuZOrder.enuZOrderBack
            matBuffers(0).bUsed = True

            'Buffer for non-buffered drawing
            mnNonBufferedBuffer = 1

            matBuffers(mnNonBufferedBuffer).sName = "Non-buffer drawing"
            matBuffers(mnNonBufferedBuffer).nZOrder = EldeLin.enuZOrder.enuZOrderFrontFront
            matBuffers(mnNonBufferedBuffer).bUsed = True
            ' The non-buffered buffer starts on scale 0. Line and Text copy the active
            ' buffer's scale into it before each immediate draw.
            matBuffers(mnNonBufferedBuffer).nScale = 0

            'GDICGraphs.bas
            'Create graph collection
            mcolGraphs = New SortedList

            'Store the surface to draw on.
            oPicture.Refresh()

            ' Cloned so the default font does not depend on the control's font. Terminate and
            ' SetGraphFont dispose this copy.
            moFont = oPicture.Font.Clone()
            moSurface = oPicture

            mfOnePixelSizeX = 1
            mfOnePixelSizeY = 1

            'CGDI.bas
            mnGraphMode = EldeLin.enuPCDGraphMode.enuGraphModeNone

            ' Must come after moSurface is stored, because Resize leaves scale 0 untouched
            ' while the surface is Nothing.
            Resize() 'Set default scale

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            ' Reached only when FilterNativeException accepts the exception. Exceptions it
            ' rejects propagate to the caller.
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try
    End Sub

    Public Sub Terminate()
        Dim sStackTrace As String = String.Empty

        Try
            If moFont IsNot Nothing Then moFont.Dispose()
            moFont = Nothing

            'Clean up
            moSurface = Nothing
            ' Graphs are dropped without their Terminate being called; DeleteGraph with
            ' Nothing does that. The list is replaced rather than set to Nothing, so the input
            ' handlers keep iterating an empty list.
            mcolGraphs = New SortedList

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Graphics that RenderEx and the primitive drawers paint on. It must stay valid for the
    ''' whole render.
    ''' </summary>
    Property GraphicsObject() As System.Drawing.Graphics
        Get
            Dim sStackTrace As String = String.Empty

            Try
                Return Me.moGraphics

            Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
                modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)

            End Try
        End Get
        Set(Value As System.Drawing.Graphics)
            moGraphics = Value
        End Set
    End Property

    ''' <summary>
    ''' Re-maps scale 0 to the current surface size, with user and device rectangles identical.
    ''' RenderEx hands this rectangle to every graph's Draw.
    ''' </summary>
    Public Sub Resize()

        Dim sStackTrace As String = String.Empty

        Try

            If moSurface Is Nothing Then Exit Sub

            With matScales(0)
                .tDevScale.fOriginX = 0
                .tDevScale.fOriginY = 0
                .tDevScale.fWidth = moSurface.Width
                .tDevScale.fHeight = moSurface.Height

                .tUserScale.fOriginX = 0
                .tUserScale.fOriginY = 0
                .tUserScale.fWidth = .tDevScale.fWidth
                .tUserScale.fHeight = .tDevScale.fHeight

                .bUsed = True
            End With

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Every graph sees the key, even after another graph has handled it. Returns True if any
    ''' graph handled it.
    ''' </summary>
    Public Function KeyDown(ByVal nKeyCode As Int16, ByVal nShift As EldeLin.enuKeyMasks) As Boolean Implements EldeLin.IOTGraphManager.KeyDown
        Dim bValue As Boolean = Nothing
        Dim bDirty As Boolean = Nothing
        Dim sStackTrace As String = String.Empty

        Try

            If mcolGraphs Is Nothing Then Exit Try

            For Each oGraph As EldeLin.IOTGraph In mcolGraphs.Values
                If oGraph.KeyDown(nKeyCode, nShift) Then
                    bValue = True
                    ' Only chart graphs are asked for their dirty state. Any one reporting
                    ' dirty triggers a single full render after the loop.
                    If oGraph.Type = EldeLin.enuGraphType.enuGraphTypeChart Then
                        bDirty = bDirty Or oGraph.Dirty()
                    End If
                End If
            Next oGraph

            If bDirty Then
                'overlays can change the background without being selected
                'Note: this was in the old 6.1 code, but I don't know if it is still needed.
                Refresh()
            End If

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try

        Return bValue
    End Function
    ''' <summary>
    ''' Stops at the first graph that handles the double click, so graphs later in key order
    ''' don't see it.
    ''' </summary>
    Public Function DoubleClick(ByVal fX As Single, ByVal fY As Single) As Boolean Implements EldeLin.IOTGraphManager.DoubleClick
        Dim bValue As Boolean = Nothing
        Dim sStackTrace As String = String.Empty

        Try

            If mcolGraphs Is Nothing Then Exit Try

            For Each oGraph As EldeLin.IOTGraph In mcolGraphs.Values
                If oGraph.DblClick(fX, fY, 0, 0, 0, 0) Then
                    bValue = True
                    Exit For
                End If
            Next

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try

        Return bValue
    End Function
    ''' <summary>
    ''' Every graph gets the event, and a dirty chart graph causes one render after the loop.
    ''' </summary>
    Public Function MouseDown(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements EldeLin.IOTGraphManager.MouseDown
        Dim bValue As Boolean = Nothing
        Dim bDirty As Boolean = Nothing
        Dim sStackTrace As String = String.Empty

        Try

            If mcolGraphs Is Nothing Then Exit Try

            For Each oGraph As EldeLin.IOTGraph In mcolGraphs.Values
                If oGraph.MouseDown(nButton, nShift, fX, fY, 0, 0, 0, 0) Then
                    If oGraph.Type = EldeLin.enuGraphType.enuGraphTypeChart Then
                        bDirty = bDirty Or oGraph.Dirty()
                    End If
                End If
            Next oGraph

            If bDirty Then
                'overlays can change the background without being selected
                'Note: this was in the old 6.1 code, but I don't know if it is still needed.
                Refresh()
            End If

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try

        Return bValue
    End Function
    ''' <summary>
    ''' Every graph gets the event, and a dirty chart graph causes one render after the loop.
    ''' </summary>
    Public Function MouseMove(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements EldeLin.IOTGraphManager.MouseMove
        Dim bValue As Boolean = Nothing
        Dim bDirty As Boolean = Nothing
        Dim sStackTrace As String = String.Empty

        Try

            If mcolGraphs Is Nothing Then Exit Try

            For Each oGraph As EldeLin.IOTGraph In mcolGraphs.Values
                If oGraph.MouseMove(nButton, nShift, fX, fY, 0, 0, 0, 0) Then
                    If oGraph.Type = EldeLin.enuGraphType.enuGraphTypeChart Then
                        bDirty = bDirty Or oGraph.Dirty()
                    End If
                End If
            Next oGraph

            If bDirty Then
                'overlays can change the background without being selected
                'Note: this was in the old 6.1 code, but I don't know if it is still needed.
                Refresh()
            End If

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try

        Return bValue
    End Function
    ''' <summary>
    ''' Every graph gets the event, and a dirty chart graph causes one render after the loop.
    ''' </summary>
    Public Function MouseUp(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single) As Boolean Implements EldeLin.IOTGraphManager.MouseUp
        Dim bValue As Boolean = Nothing
        Dim bDirty As Boolean = Nothing
        Dim sStackTrace As String = String.Empty

        Try

            If mcolGraphs Is Nothing Then Exit Try

            For Each oGraph As EldeLin.IOTGraph In mcolGraphs.Values
                If oGraph.MouseUp(nButton, nShift, fX, fY, 0, 0, 0, 0) Then
                    If oGraph.Type = EldeLin.enuGraphType.enuGraphTypeChart Then
                        bDirty = bDirty Or oGraph.Dirty()
                    End If
                End If
            Next oGraph

            If bDirty Then
                'overlays can change the background without being selected
                'Note: this was in the old 6.1 code, but I don't know if it is still needed.
                Refresh()
            End If

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try

        Return bValue
    End Function
    ''' <summary>
    ''' Exceptions the filter accepts are logged here instead of reaching the caller.
    ''' </summary>
    Public Sub Render()
        Dim sStackTrace As String = String.Empty

        Try
            RenderEx()

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try
    End Sub
    Public Sub RenderEx(Optional ByVal bDraw As Boolean = True)
        'bDraw  Normally, this is false for overlay.  In this
        '       case, the draw step at the end of the routine
        '       will not occur.


        Dim sStackTrace As String = String.Empty
        Try

            Dim nI As Integer
            Dim nZOrder As EldeLin.enuZOrder
            Dim dStart As Date = Now()
            If mnNumBuffers = 0 Then Exit Sub
            ' Without a Graphics there is nothing to paint on, so ask the control to repaint
            ' and leave.
            If moGraphics Is Nothing Then
                moSurface.Invalidate()
                Exit Sub
            End If

            ' A render requested while one is running is dropped, not queued.
            If mbRendering Then Exit Sub
            mbRendering = True
            ' The inner Finally clears mbRendering even when a graph's Draw throws or bDraw is
            ' False.
            Try

                'Start with a blank screen
                DisableBuffers()
                ' Every buffer must be enabled again during this pass to be painted. The
                ' default buffer is emptied so it holds only what is added during this pass.
                ClearBuffer(0)

                'Set non-buffered drawing and clear the corresponding buffer
                mnActiveBuffer = 0

                'Show render time
                If gbDebug Then
                    ' The same text is drawn one pixel lower-right in black, then in white on
                    ' top, to give a shadow. The render time is stored in milliseconds, so
                    ' dividing by 1000 shows seconds.
                    Text("Render Time: " + Format(mdRenderTime / 1000, "0.00"), 101, 101, 0, 0, vbBlack, Nothing, EldeLin.enuTextFormat.enuTextFormatLeftTop)
                    Text("Render Time: " + Format(mdRenderTime / 1000, "0.00"), 100, 100, 0, 0, vbWhite, Nothing, EldeLin.enuTextFormat.enuTextFormatLeftTop)
                End If

                'Draw graphs
                For Each oGraph As EldeLin.IOTGraph In mcolGraphs.Values
                    ' Each graph gets scale 0's device rectangle, which is the whole surface
                    ' as last set by Resize.
                    oGraph.Draw(matScales(0).tDevScale.fOriginX, matScales(0).tDevScale.fOriginY, matScales(0).tDevScale.fWidth, matScales(0).tDevScale.fHeight, -1, -1)
                Next

                ' Returning here skips painting and the RenderComplete event. The Finally
                ' still clears mbRendering.
                If Not bDraw Then Exit Sub

                'Display drawing buffers in order of z-order
                DrawBuffer(0) 'Finish default buffer so all other buffers can be handled the same

                'Loop through all z-orders
                nZOrder = 0
                ' Buffers with a z-order outside 0 to 3 are never painted. Within one z-order
                ' they paint in index order, so later buffers cover earlier ones.
                Do While nZOrder <= 3
                    'Loop through all buffers
                    For nI = 0 To mnNumBuffers - 1
                        'Render if buffer is drawable and z-order matches
                        If (matBuffers(nI).nZOrder = nZOrder) And (matBuffers(nI).bDraw) Then RenderBuffer(nI)
                    Next nI
                    nZOrder = CType(CInt(nZOrder) + 1, EldeLin.enuZOrder)
                Loop

                'Draw crosshairs if necessary
                RaiseEvent DrawCrosshairs(mbCrosshairsVisible, mnCrosshairsX, Nothing)

                'Timer
                mdRenderTime = Now().Subtract(dStart).TotalMilliseconds

            Finally
                mbRendering = False
            End Try

            'Notify the control that the rendering is complete
            RaiseEvent RenderComplete()

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try
    End Sub
    ''' <summary>
    ''' The call order sets the stacking within a buffer. Lines are painted first and clipped
    ''' text last, so later primitive kinds cover earlier ones.
    ''' </summary>
    Public Sub RenderBuffer(ByVal nBuffer As Integer)
        Dim sStackTrace As String = String.Empty

        Try

            'Draw primitive graphics if they exist
            DrawPrimitiveLines(nBuffer, moGraphics)
            DrawPrimitivePolyLines(nBuffer, moGraphics)
            DrawPrimitivePolyLineWithColors(nBuffer, moGraphics)
            DrawPrimitiveText(nBuffer, moGraphics)
            DrawPrimitiveTextures(nBuffer, moGraphics)
            DrawPrimitivePolygons(nBuffer, moGraphics)
            DrawPrimitiveEllipses(nBuffer, moGraphics)
            DrawPrimitiveArcs(nBuffer, moGraphics)
            DrawClippedText(nBuffer, moGraphics)

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Uses exact float comparison. Points can be used unconverted only when both rectangles
    ''' match exactly and neither side is log.
    ''' </summary>
    Private Function NeedToScale(ByRef tFromScale As EldeLin.tScale, ByVal bFromScaleIsLog As Boolean, ByRef tToScale As EldeLin.tScale, ByVal bToScaleIsLog As Boolean) As Boolean

        'Check to see if the passed user scale is different than
        'the passed dev coords.  If so, return true.  Can be used to
        'decide if scaling is necessary.

        If (tFromScale.fOriginX <> tToScale.fOriginX) Or (tFromScale.fOriginY <> tToScale.fOriginY) Or (tFromScale.fHeight <> tToScale.fHeight) Or (tFromScale.fWidth <> tToScale.fWidth) Or (bFromScaleIsLog Or bToScaleIsLog) Then NeedToScale = True

    End Function
    ''' <summary>
    ''' Paints the line window of the buffer. The pen and brush are reused across lines and
    ''' rebuilt only when the needed color changes; the pen is also rebuilt on a dash style
    ''' change.
    ''' </summary>
    Private Sub DrawPrimitiveLines(ByVal nBuffer As Integer, ByVal oGraphics As System.Drawing.Graphics)
        Dim nI As Integer
        Dim o As System.Drawing.Pen
        Dim oBrush As System.Drawing.Brush
        Dim oCurrentColor As System.Drawing.Color
        Dim X1 As Single
        Dim Y1 As Single
        Dim X2 As Single
        Dim Y2 As Single

        With matBuffers(nBuffer)
            'Draw lines in buffer, if any
            If .nDrawNumLines <= 0 Then Exit Sub
            ' Seeded from the first line in the window. Nothing is drawn for an empty window.
            o = New System.Drawing.Pen(.atLines(.nDrawStartLine).oColor)
            o.DashStyle = .atLines(.nDrawStartLine).nLineStyle
            o.Width = .atLines(.nDrawStartLine).nLineWidth

            oBrush = New System.Drawing.SolidBrush(.atLines(.nDrawStartLine).oColor)
            oCurrentColor = .atLines(.nDrawStartLine).oColor
            For nI = .nDrawStartLine To .nDrawStartLine + .nDrawNumLines - 1
                'scale the coordinates.
                CScaling.ConvertCoordinates(matScales(.nScale), True, .atLines(nI).fX1, .atLines(nI).fY1, X1, Y1)
                CScaling.ConvertCoordinates(matScales(.nScale), True, .atLines(nI).fX2, .atLines(nI).fY2, X2, Y2)

                If .atLines(nI).nFlags <> EldeLin.enuLineFlags.BF Then
                    'set the pen to the correct color and style
                    If Not .atLines(nI).oColor.Equals(o.Color) Or .atLines(nI).nLineStyle <> o.DashStyle Then
                        'dispose of the old pen and create the new one.
                        o.Dispose()
                        o = New System.Drawing.Pen(.atLines(nI).oColor)
                        o.DashStyle = .atLines(nI).nLineStyle
                        o.Width = .atLines(nI).nLineWidth
                    End If
                Else 'filled bar
                    If Not .atLines(nI).oColor.Equals(oCurrentColor) Then
                        oBrush.Dispose()
                        'get a matching brush.
                        oBrush = New System.Drawing.SolidBrush(.atLines(nI).oColor)
                        oCurrentColor = .atLines(nI).oColor
                    End If
                End If


                If .atLines(nI).nFlags = EldeLin.enuLineFlags.B Then
                    'Drawing a box
                    'calling drawrectangle() causes half-pixel rendering problems.
                    'the corners are messed up, and the top is one pixel high.  
                    'Compensation is necessary.
                    If Y2 - Y1 < 0 Then
                        ' The smaller Y is used as the top, so the height passed is never
                        ' negative. A zero height becomes 0.01 so a flat box still produces
                        ' output.
                        oGraphics.DrawRectangle(o, X1, Y2, X2 - X1, Y1 - Y2 + modUtility.TIIf(Y1 - Y2 = 0, 0.01F, 0F))
                    Else
                        oGraphics.DrawRectangle(o, X1, Y1, X2 - X1, Y2 - Y1 + modUtility.TIIf(Y2 - Y1 = 0, 0.01F, 0F))
                    End If

                    'draw again with lyne compensated coordinates to make thin box borders correct
                    oGraphics.DrawRectangle(o, X1, Y1, X2 - X1, Y2 - Y1)
                ElseIf .atLines(nI).nFlags = EldeLin.enuLineFlags.BF Then
                    'Drawing a filled rectangle
                    'make negative height bars a blob long enough to draw (one pixel)
                    If Y2 - Y1 < 0 Then
                        ' Same normalisation as for boxes: the height is never negative, and
                        ' 0.01 replaces 0 so a zero-height bar still paints.
                        oGraphics.FillRectangle(oBrush, X1, Y2, X2 - X1, Y1 - Y2 + modUtility.TIIf(Y1 - Y2 = 0, 0.01F, 0F))
                    Else
                        oGraphics.FillRectangle(oBrush, X1, Y1, X2 - X1, Y2 - Y1 + modUtility.TIIf(Y2 - Y1 = 0, 0.01F, 0F))
                    End If
                ' Box and filled-bar flags are tested first, so bXOR only affects plain lines.
                ElseIf .atLines(nI).bXOR Then
                    ' Drawn straight onto the screen in screen coordinates, bypassing
                    ' oGraphics, with coordinates rounded to whole pixels. Drawing a
                    ' reversible line twice at the same spot restores what was there.
                    System.Windows.Forms.ControlPaint.DrawReversibleLine(moSurface.PointToScreen(New Point(CInt(X1), CInt(Y1))), moSurface.PointToScreen(New Point(CInt(X2), CInt(Y2))), Color.White)
                    'Drawing a surface level line
                Else
                    oGraphics.DrawLine(o, X1, Y1, X2, Y2)
                End If
            Next nI
            o.Dispose()
            oBrush.Dispose()
        End With

    End Sub
    ''' <summary>
    ''' Points are converted only when NeedToScale reports that the user and device rectangles
    ''' differ. Otherwise user values are used directly as device values.
    ''' </summary>
    Private Sub DrawPrimitivePolyLines(ByVal nBuffer As Integer, ByVal oGraphics As System.Drawing.Graphics)
        Dim nI As Integer
        Dim nJ As Integer
        Dim vpts() As System.Drawing.PointF
        Dim o As System.Drawing.Pen
        If matBuffers(nBuffer).nNumPolyLines <= 0 Then Exit Sub
        With matBuffers(nBuffer)
            'Loop through poly-lines
            For nI = 0 To (.nNumPolyLines - 1)

                'draw poly-line if there are at least two points
                If .atPolyLines(nI).nNumPoints > 1 Then 'Need at least 2 points

                    'Transform all points in poly line
                    ReDim vpts(.atPolyLines(nI).nNumPoints - 1)
                    ' The user side is passed as never log and the device side carries the
                    ' scale's log flag, so any log scale forces conversion.
                    If NeedToScale(matScales(.nScale).tUserScale, False, matScales(.nScale).tDevScale, matScales(.nScale).bLogScale) Then
                        For nJ = 0 To .atPolyLines(nI).nNumPoints - 1
                            Dim fX As Single
                            Dim fY As Single
                            CScaling.ConvertCoordinates(matScales(.nScale), True, .atPolyLines(nI).afX(nJ), .atPolyLines(nI).afY(nJ), fX, fY)
                            vpts(nJ).X = fX
                            vpts(nJ).Y = fY
                        Next nJ
                    Else
                        For nJ = 0 To .atPolyLines(nI).nNumPoints - 1
                            vpts(nJ).X = .atPolyLines(nI).afX(nJ)
                            vpts(nJ).Y = .atPolyLines(nI).afY(nJ)
                        Next nJ
                    End If

                    'set pen to the correct color and style
                    o = New System.Drawing.Pen(.atPolyLines(nI).oLineColor)
                    o.DashStyle = .atPolyLines(nI).nLineStyle

                    'Draw poly-line
                    oGraphics.DrawLines(o, vpts)
                    o.Dispose()
                End If
            Next nI
        End With
    End Sub
    ''' <summary>
    ''' Each point's color covers the stretch from the midpoint with its previous point to the
    ''' midpoint with its next one. Example with x at 0, 10 and 20: the first color draws 0 to
    ''' 5, the second 5 to 15, the third 15 to 20.
    ''' </summary>
    Private Sub DrawPrimitivePolyLineWithColors(ByVal nBuffer As Integer, ByVal oGraphics As System.Drawing.Graphics)
        Dim nI As Integer
        Dim nJ As Integer
        Dim bConvert As Boolean
        Dim ptpre As System.Drawing.PointF
        Dim ptcur As System.Drawing.PointF
        Dim ptnext As System.Drawing.PointF
        Dim fMidX As Single
        Dim fMidY As Single
        Dim o As System.Drawing.Pen
        If matBuffers(nBuffer).nNumPolyLinesColor <= 0 Then Exit Sub
        With matBuffers(nBuffer)
            'Loop through buffer
            For nI = 0 To (.nNumPolyLinesColor - 1)
                'draw poly-lines if there are at least two points
                If .atPolyLinesColors(nI).nNumPoints > 1 Then 'Need at least 2 points

                    'Transform all points in poly line
                    bConvert = NeedToScale(matScales(.nScale).tUserScale, False, matScales(.nScale).tDevScale, matScales(.nScale).bLogScale)
                    If bConvert Then
                        'Only the first point needs conversion here.  See note below for other points.
                        CScaling.ConvertCoordinates(matScales(.nScale), True, .atPolyLinesColors(nI).afX(0), .atPolyLinesColors(nI).afY(0), ptpre.X, ptpre.Y)
                    Else
                        'set the first point.
                        ptpre = New PointF(.atPolyLinesColors(nI).afX(0), .atPolyLinesColors(nI).afY(0))
                    End If
                    'convert each point in the line...
                    For nJ = 0 To (.atPolyLinesColors(nI).nNumPoints - 1)
                        Dim bLastPoint As Boolean
                        ' On the last point, fMidX and fMidY keep the previous midpoint, and
                        ' only the segment up to the point is drawn. On the first pass ptpre
                        ' equals the first point, so the first DrawLine has zero length.
                        bLastPoint = (nJ = (.atPolyLinesColors(nI).nNumPoints - 1))
                        'the bisector between this point and the next one, except for the last pass through the numpoints loop
                        If Not bLastPoint Then
                            ' The midpoint is taken in user values before conversion, so on a
                            ' log scale it is not the on-screen midpoint.
                            fMidX = (.atPolyLinesColors(nI).afX(nJ) + .atPolyLinesColors(nI).afX(nJ + 1)) / 2
                            fMidY = (.atPolyLinesColors(nI).afY(nJ) + .atPolyLinesColors(nI).afY(nJ + 1)) / 2
                        End If
                        If bConvert Then
                            'Only the current point and the bisector need conversion here.  See note above the loop for the first point.
                            CScaling.ConvertCoordinates(matScales(.nScale), True, .atPolyLinesColors(nI).afX(nJ), .atPolyLinesColors(nI).afY(nJ), ptcur.X, ptcur.Y)
                            CScaling.ConvertCoordinates(matScales(.nScale), True, fMidX, fMidY, ptnext.X, ptnext.Y)
                        Else
                            ptcur = New PointF(.atPolyLinesColors(nI).afX(nJ), .atPolyLinesColors(nI).afY(nJ))
                            ptnext = New PointF(fMidX, fMidY)
                        End If

                        'set pen to the correct color and style
                        o = New System.Drawing.Pen(.atPolyLinesColors(nI).aoLineColor(nJ))
                        o.DashStyle = .atPolyLinesColors(nI).nLineStyle

                        'Draw the segment from the previous bisector to the point
                        oGraphics.DrawLine(o, ptpre, ptcur)
                        'draw the segment to the bisector
                        If Not bLastPoint Then
                            oGraphics.DrawLine(o, ptcur, ptnext)
                        End If
                        'Remember the bisector point
                        ptpre = ptnext
                        o.Dispose()
                    Next nJ
                End If
            Next nI
        End With
    End Sub
    ''' <summary>
    ''' Paints the string window of the buffer. The fonts belong to the buffer entries and are
    ''' disposed by ClearBuffer, not here.
    ''' </summary>
    Private Sub DrawPrimitiveText(ByVal nBuffer As Integer, ByVal oGraphics As System.Drawing.Graphics)
        Dim nI As Integer
        Dim oFont As Font
        Dim oCurrentColor As System.Drawing.Color
        Dim oBrush As System.Drawing.Brush
        Dim oFontSetting As Font = Nothing
        Dim oDrawFormat As New StringFormat
        Dim rect As New System.Drawing.RectangleF
        Dim X1 As Single
        Dim Y1 As Single
        'Return if there are no strings to draw
        With matBuffers(nBuffer)
            'Draw strings in buffer, if any
            If .nDrawNumStrings <= 0 Then Exit Sub
            oCurrentColor = .atStrings(.nDrawStartString).oColor
            oBrush = New System.Drawing.SolidBrush(.atStrings(.nDrawStartString).oColor)

            For nI = .nDrawStartString To .nDrawStartString + .nDrawNumStrings - 1
                oFont = .atStrings(nI).oFont

                If Not oCurrentColor.Equals(.atStrings(nI).oColor) Then
                    'changing the color, so release the old brush
                    oBrush.Dispose()
                    'get a brush to match the new font color.
                    oBrush = New System.Drawing.SolidBrush(.atStrings(nI).oColor)
                    oCurrentColor = .atStrings(nI).oColor
                End If

                ' The StringFormat is reused for every string and reconfigured from each
                ' entry's nFormat.
                SetStringFormatFlags(oDrawFormat, .atStrings(nI).nFormat)
                'scale the coordinates.  
                CScaling.ConvertCoordinates(matScales(.nScale), True, .atStrings(nI).fX, .atStrings(nI).fY, X1, Y1)

                ' With zero width or height, the text is placed at the converted point.
                ' Otherwise it is laid out in a rectangle whose size is used in device units
                ' without scaling.
                If .atStrings(nI).fWidth = 0 Or .atStrings(nI).fHeight = 0 Then
                    'no resize
                    oGraphics.DrawString(.atStrings(nI).sText, oFont, oBrush, X1, Y1, oDrawFormat)
                Else
                    'resize the string
                    rect.X = X1
                    rect.Y = Y1
                    rect.Width = .atStrings(nI).fWidth
                    rect.Height = .atStrings(nI).fHeight
                    oGraphics.DrawString(.atStrings(nI).sText, oFont, oBrush, rect, oDrawFormat)
                End If
                If Not oFontSetting Is Nothing Then oFontSetting.Dispose()

            Next nI
            oBrush.Dispose()
        End With

    End Sub
    ''' <summary>
    ''' Unlike DrawPrimitiveText, this paints every stored clip text, with no draw window.
    ''' </summary>
    Private Sub DrawClippedText(ByVal nBuffer As Integer, ByVal oGraphics As System.Drawing.Graphics)
        Dim nI As Integer
        Dim oFont As Font
        Dim oCurrentColor As System.Drawing.Color
        Dim oBrush As System.Drawing.Brush
        Dim oFontSetting As Font = Nothing
        Dim oDrawFormat As New StringFormat
        Dim X1 As Single = Nothing
        Dim Y1 As Single = Nothing
        Dim oClipRegion As System.Drawing.Region

        'Return if there are no strings to draw
        With matBuffers(nBuffer)
            'Draw strings in buffer, if any
            If .nNumText <= 0 Then Exit Sub

            oCurrentColor = .atClipText(0).oColor
            oBrush = New System.Drawing.SolidBrush(.atClipText(nI).oColor)

            For nI = 0 To .nNumText - 1
                oFont = .atClipText(nI).oFont
                If Not oCurrentColor.Equals(.atClipText(nI).oColor) Then
                    'changing the color, so release the old brush
                    oBrush.Dispose()
                    'get a brush to match the new font color.
                    oBrush = New System.Drawing.SolidBrush(.atClipText(nI).oColor)
                    oCurrentColor = .atClipText(nI).oColor
                End If

                SetStringFormatFlags(oDrawFormat, 0)
                'scale the coordinates.  
                CScaling.ConvertCoordinates(matScales(.nScale), True, .atClipText(nI).fX, .atClipText(nI).fY, X1, Y1)

                'Set the clip region
                oClipRegion = New System.Drawing.Region(.atClipText(nI).tClipRect)
                ' The clip rectangle is applied as stored, without scale conversion, while the
                ' text position is converted. ResetClip afterwards removes any clip region on
                ' oGraphics, including one set before rendering.
                oGraphics.Clip = oClipRegion

                'Draw the text
                oGraphics.DrawString(.atClipText(nI).sText, oFont, oBrush, X1, Y1, oDrawFormat)

                'Reset the clip region
                oGraphics.ResetClip()
                oClipRegion.Dispose()

                If Not oFontSetting Is Nothing Then oFontSetting.Dispose()

            Next nI
            oBrush.Dispose()
        End With
    End Sub

    ''' <summary>
    ''' Later checks win. SDRAW_CENTER_VER overrides SDRAW_BOTTOM, SDRAW_RIGHT overrides
    ''' SDRAW_CENTER_HOR, and end ellipsis overrides word ellipsis, which overrides path
    ''' ellipsis.
    ''' </summary>
    Private Sub SetStringFormatFlags(ByVal oDrawFormat As System.Drawing.StringFormat, ByVal nFormat As EldeLin.enuTextFormat)
        ' NoWrap is always kept. Without SDRAW_NO_CLIP, the text is clipped to its layout
        ' rectangle.
        oDrawFormat.FormatFlags = StringFormatFlags.NoWrap 'Must set StringFormatFlags.NoClip if the string extends the draw region

        'Check the vertical alighnment
        oDrawFormat.LineAlignment = StringAlignment.Near
        If (nFormat And EldeLin.enuTextFormat.enuTextFormatBottom) <> 0 Then oDrawFormat.LineAlignment = StringAlignment.Far
        If (nFormat And EldeLin.enuTextFormat.enuTextFormatVCenter) <> 0 Then oDrawFormat.LineAlignment = StringAlignment.Center

        'Check horizontal alighnment
        oDrawFormat.Alignment = StringAlignment.Near
        If (nFormat And EldeLin.enuTextFormat.enuTextFormatHCenter) <> 0 Then oDrawFormat.Alignment = StringAlignment.Center
        If (nFormat And EldeLin.enuTextFormat.enuTextFormatRight) <> 0 Then oDrawFormat.Alignment = StringAlignment.Far

        'Check trimming options
        If (nFormat And EldeLin.enuTextFormat.enuTextFormatPathEllipsis) <> 0 Then oDrawFormat.Trimming = StringTrimming.EllipsisPath
        If (nFormat And EldeLin.enuTextFormat.enuTextFormatWordEllipsis) <> 0 Then oDrawFormat.Trimming = StringTrimming.EllipsisWord
        If (nFormat And EldeLin.enuTextFormat.enuTextFormatEndEllipsis) <> 0 Then oDrawFormat.Trimming = StringTrimming.EllipsisCharacter

        'Check for other options
        If (nFormat And EldeLin.enuTextFormat.enuTextFormatNoClip) <> 0 Then oDrawFormat.FormatFlags = StringFormatFlags.NoWrap Or StringFormatFlags.NoClip 'Don't clip the string if extends the draw region
        If (nFormat And EldeLin.enuTextFormat.enuTextFormatNoPrefix) <> 0 Then oDrawFormat.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None 'No ampersand prefix
    End Sub

    ''' <summary>
    ''' Texture coordinates are in units of the texture's nBitmapPixelSize. Example: size 16,
    ''' fTU1 1 and fTU2 3 give a 32 pixel wide piece starting at source X 16 plus fOffsetX times
    ''' 16. The destination is placed at fX, fY without scale conversion.
    ''' </summary>
    Private Sub DrawPrimitiveTextures(ByVal nBuffer As Integer, ByVal oGraphics As System.Drawing.Graphics)
        Dim nI As Integer
        Dim oImage As System.Drawing.Image
        Dim oDestRect As System.Drawing.Rectangle
        Dim nBmpSize As Integer
        Dim oImgAttr As New System.Drawing.Imaging.ImageAttributes
        Dim oColor As System.Drawing.Color

        If matBuffers(nBuffer).nNumTextures <= 0 Then Exit Sub
        'Draw all textures
        For nI = 0 To matBuffers(nBuffer).nNumTextures - 1
            'Get texture image
            With matBuffers(nBuffer).atTextures(nI)
                oImage = matTextures(.nTextureID).oImage
                nBmpSize = matTextures(.nTextureID).nBitmapPixelSize
                oColor = matTextures(.nTextureID).oTransparentColor
                ' The low and high keys are the same color, so only pixels of exactly that
                ' color become transparent.
                oImgAttr.SetColorKey(oColor, oColor) 'make sure transparent pixels in the image are not displayed

                'Find destination rectangle
                oDestRect = New Rectangle(.fX, .fY, (.fTU2 - .fTU1) * nBmpSize, (.fTV2 - .fTV1) * nBmpSize)

                'Draw texture
                oGraphics.DrawImage(oImage, oDestRect, CInt((.fTU1 + .fOffsetX) * nBmpSize), CInt((.fTV1 + .fOffsetY) * nBmpSize), oDestRect.Width, oDestRect.Height, GraphicsUnit.Pixel, oImgAttr)
            End With
        Next nI
        oImgAttr.Dispose()

    End Sub

    ''' <summary>
    ''' Every point of every polygon is converted, whatever NeedToScale would say. The fill
    ''' comes before the outline so the outline stays visible.
    ''' </summary>
    Private Sub DrawPrimitivePolygons(ByVal nBuffer As Integer, ByVal oGraphics As System.Drawing.Graphics)
        Dim nI As Integer
        Dim nJ As Integer
        Dim nScale As Integer
        Dim vPts() As System.Drawing.PointF
        Dim o As System.Drawing.Pen
        Dim oBrush As System.Drawing.Brush
        Dim X1 As Single 'Variable to hold the screen coordinates after transform.
        Dim Y1 As Single 'Variable to hold the screen coordinates after transform.
        'Draw polygons, if there are any
        If matBuffers(nBuffer).nNumPolygons <= 0 Then Exit Sub
        'Scale to use while drawing polygons
        nScale = matBuffers(nBuffer).nScale
        For nI = 0 To matBuffers(nBuffer).nNumPolygons - 1
            With matBuffers(nBuffer).atPolygons(nI)
                'Transform points from user to screen coordinates
                ReDim vPts(.nNumPoints - 1)
                For nJ = 0 To .nNumPoints - 1
                    'transform each point for the polygon
                    CScaling.ConvertCoordinates(matScales(nScale), True, .afX(nJ), .afY(nJ), X1, Y1)
                    vPts(nJ).X = X1
                    vPts(nJ).Y = Y1
                Next nJ

                'set brush to filled color
                oBrush = New System.Drawing.SolidBrush(.oFillColor)
                'fill the polygon
                oGraphics.FillPolygon(oBrush, vPts)
                oBrush.Dispose()
                'Draw polygon outline
                o = New System.Drawing.Pen(.oLineColor)
                oGraphics.DrawPolygon(o, vPts)
                o.Dispose()
            End With
        Next nI

    End Sub
    Private Sub DrawPrimitiveEllipses(ByVal nBuffer As Integer, ByVal oGraphics As System.Drawing.Graphics)

    End Sub

    ''' <summary>
    ''' Paints the arc window of the buffer. The corners are sorted after conversion, because
    ''' conversion can swap their order, which would otherwise give a negative width or height.
    ''' </summary>
    Private Sub DrawPrimitiveArcs(ByVal nBuffer As Integer, ByVal oGraphics As System.Drawing.Graphics)
        Dim nI As Integer
        Dim nScale As Integer
        Dim Y1 As Single = Nothing
        Dim Y2 As Single = Nothing
        Dim X1 As Single = Nothing
        Dim X2 As Single = Nothing
        'Draw arcs, if there are any
        If matBuffers(nBuffer).nNumArcs <= 0 Then Exit Sub
        'Scale to use while drawing arcs
        nScale = matBuffers(nBuffer).nScale

        'Draw arcs in this buffer
        With matBuffers(nBuffer)
            For nI = .nDrawStartArc To .nDrawStartArc + .nDrawNumArcs - 1
                With .atArcs(nI)
                    'Transform corners from user to screen coordinates

                    CScaling.ConvertCoordinates(matScales(nScale), True, .fLeft, .fTop, X1, Y1)
                    CScaling.ConvertCoordinates(matScales(nScale), True, .fRight, .fBottom, X2, Y2)
                    If X1 > X2 Then
                        Dim temp As Single
                        temp = X2
                        X2 = X1
                        X1 = temp
                    End If

                    If Y2 < Y1 Then
                        Dim temp As Single
                        temp = Y2
                        Y2 = Y1
                        Y1 = temp
                    End If

                    'Draw the arc
                    Using o As New System.Drawing.Pen(.oLineColor)
                        ' A sweep of 360 degrees from 0 draws the whole ellipse outline in the
                        ' bounding box.
                        oGraphics.DrawArc(o, X1, Y1, X2 - X1, Y2 - Y1, 0, 360)
                    End Using
                End With
            Next nI
        End With

    End Sub
    Private Sub DrawEllipseSegment(ByVal hdc As Long, ByVal fOriginX As Single, ByVal fOriginY As Single, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal hPenOutline As Long, ByVal hPenFill As Long)

    End Sub
    ''' <summary>
    ''' Called at the start of every render. A buffer stays hidden until DrawBuffer or
    ''' DrawBufferEx enables it again.
    ''' </summary>
    Private Sub DisableBuffers()
        'Disable drawing for all buffers
        Dim nI As Integer
        For nI = 0 To mnNumBuffers - 1
            matBuffers(nI).bDraw = False
        Next
    End Sub
    ''' <summary>
    ''' Swaps the low and high bytes of the 24-bit color and keeps the top byte, so applying it
    ''' twice gives back the input. Example: &amp;H00102030 becomes &amp;H00302010.
    ''' </summary>
    Public Shared Function ReverseColor(ByVal nColor As Integer) As Integer

        'Convert VB color code ($00BBGGRR) to GDI color code ($00RRGGBB) or GDI to VB

        Dim sStackTrace As String = String.Empty

        Try

            Dim nBottom As Integer
            Dim nTop As Integer
            Dim nMiddle As Integer
            'Strip alpha
            nTop = nColor And &HFF000000
            nColor = nColor And &HFFFFFF

            'Convert colors
            nBottom = (nColor \ 65536) Mod 256
            nMiddle = (nColor \ 256) Mod 256
            Return ((((nColor \ 1) Mod 256) * 65536) + (nMiddle * 256) + nBottom) Or nTop

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try

    End Function

#Region "CGDI Functions"

    ''' <summary>
    ''' nScale must be an existing index into matScales. A log flag makes NeedToScale convert
    ''' every point on this scale.
    ''' </summary>
    Public Sub SetLogScale(ByVal nScale As Integer, ByVal bLogScale As Boolean)

        Dim sStackTrace As String = String.Empty

        Try

            matScales(nScale).bLogScale = bLogScale

        Catch e As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace)
        End Try
    End Sub

#End Region

End Class
