' Draws a Fibonacci arc study on a chart picture and lets the user create, move, reshape, select
' and delete it with the mouse. The study is held as two anchor points in user coordinates, with X
' as a bar offset and Y as a price. Those points are stored in a CDrawsettingsFibonacciArc object
' as two dates and two prices. Initialize and SetSettings turn the stored dates back into bar
' offsets, and GetSettings and GetProperties turn the offsets back into dates. Draw computes one
' half-circle per ratio around point 2 and caches their device bounding boxes, which DoSelection
' then uses to hit-test clicks on the arcs. During a drag, MouseMove calls Draw twice in XOR mode,
' first to erase the old shape and then to paint the new one, and MouseUp draws the final shape
' with the copy pen.
Option Strict Off
Option Explicit On

''' <summary>
''' Implements the chart's graph interface through the overrides of CGraphBase. moDP and mlScale
''' come from the base class and are used here as the data provider and the drawing scale.
''' </summary>
<Microsoft.VisualBasic.ComClass("BAE6203D-2D18-4C45-8A97-7B9571689097", "22E0529D-7443-4984-A52B-9ACD0D13A54C")> Public Class CDrawFibonacciArc
    Inherits EldeLin.CGraphBase

    '********************************************************************************
    '*                                                                              *
    '*                         Class CDrawFibonacciArc                              *
    '*                                                                              *
    '********************************************************************************

    '*** Name *********************************************************************
    '* CDrawFibonacciArc: Draws study fibonacci arc
    '********************************************************************************


    '********************************************************************************
    '********************************************************************************
    '****                   PRIVATE DECLARATIONS AREA                                ****
    '********************************************************************************
    '********************************************************************************

    '--- Instance variables

    Private Enum enuSelect
        ''' <summary>
        ''' The value 0 means nothing was hit, so MouseDown can assign mnSelect straight into the
        ''' Boolean mbMouseIn and get False only when nothing was selected.
        ''' </summary>
        enuSelectNone
        ''' <summary>
        ''' The 6x6 handle on point 1 was hit, so a drag moves point 1 only.
        ''' </summary>
        enuSelectPoint1
        ''' <summary>
        ''' The handle on point 2 was hit, and this is also what DoSelection returns while the study
        ''' has not been created yet, so the first drag pulls out point 2.
        ''' </summary>
        enuSelectPoint2
        ''' <summary>
        ''' The dashed line or one of the arcs was hit, so a drag translates both points by the same
        ''' offset.
        ''' </summary>
        enuSelectAll
    End Enum

    ''' <summary>
    ''' The picture the study draws on and converts coordinates with. Set in Initialize, and every
    ''' public drawing or mouse method exits early while it is Nothing.
    ''' </summary>
    Private moPCD As EldeLin.IOTPicture
    ''' <summary>
    ''' The part grabbed by the last left-button press. MouseMove uses it to decide which
    ''' coordinates to change, and MouseUp resets it to none.
    ''' </summary>
    Private mnSelect As enuSelect
    ''' <summary>
    ''' Whether the selection handles should be shown. Written only through the Selected setter,
    ''' which also repaints the handles when the value changes.
    ''' </summary>
    Private mbSelected As Boolean
    ''' <summary>
    ''' False until the first left press places the two points, and False again when restored
    ''' settings hold no usable dates. While False, DoSelection reports point 2 so the first drag
    ''' defines the study.
    ''' </summary>
    Private mbRealLine As Boolean       'drawing phase
    ''' <summary>
    ''' True between a left press on some part and the matching MouseUp. While True, Draw and
    ''' DrawSelection use the XOR pen so that a second identical draw erases the first.
    ''' </summary>
    Private mbMouseIn As Boolean        'mouse button pressed

    ''' <summary>
    ''' Holds color, line style and width, tag, timeframe and the persisted anchor dates and prices.
    ''' It is created once in New and never replaced, so every method may use it without a null
    ''' check.
    ''' </summary>
    Private moSettings As CDrawsettingsFibonacciArc

    ''' <summary>
    ''' X of point 1 as a bar offset, the unit that ConvertDateToTBO returns. MouseUp rounds it to a
    ''' whole number.
    ''' </summary>
    Private mfX1 As Single              'user coordinate
    Private mfX2 As Single              'user coordinate
    Private mfY1 As Single              'user coordinate
    Private mfY2 As Single              'user coordinate

    ''' <summary>
    ''' Fractions of the distance between the two points. Each entry yields one arc radius, and the
    ''' entry count fixes the number of rows in mafDevArcs.
    ''' </summary>
    Private mafRatios() As Single        'fibonacci ratios
    ''' <summary>
    ''' One row per ratio with four columns: left X, lower Y, right X and upper Y in device units of
    ''' the arc's bounding box. Filled by Draw and read by DoSelection, so hit-testing reflects the
    ''' last drawn scale and position.
    ''' </summary>
    Private mafDevArcs(,) As Single		'devices coordinates for fibonacci arc

    ''' <summary>
    ''' Snapshot of the points taken at mouse down. MouseUp compares against it so GraphChange fires
    ''' only when the drag actually moved something.
    ''' </summary>
    Private mfX1Orig As Single          'user coordinate
    Private mfX2Orig As Single          'user coordinate
    Private mfY1Orig As Single          'user coordinate
    Private mfY2Orig As Single          'user coordinate

    ''' <summary>
    ''' User-space mouse position at the previous press or move. MouseMove uses the difference from
    ''' it to translate the whole study.
    ''' </summary>
    Private mfX As Single               'for mouse movements
    Private mfY As Single               'for mouse movements

    ''' <summary>
    ''' Chart zone rectangle in device units, remembered from the last Draw or MouseDown. Mouse
    ''' handlers redraw with it because they receive no draw rectangle of their own.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single

    '********************************************************************************
    '********************************************************************************
    '****                  PUBLIC DECLARATIONS AREA                                  ****
    '********************************************************************************
    '********************************************************************************
#Region "Objects Interfaces"

    '*** Method *******************************************************************
    '* Name: IOTGraph_Draw : Draws fibonacci arcs
    '*
    '******************************************************************************
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim fX1 As Single
        Dim fY1 As Single
        Dim fX3 As Single
        Dim fY3 As Single
        Dim fX2 As Single
        Dim fY2 As Single
        Dim fX4 As Single
        Dim fY4 As Single
        Dim nOldPCDDrawMode As EldeLin.enuPCDDrawMode
        Dim nOldLineStyle As EldeLin.enuLineStyle

        Dim sNativeStack As String = String.Empty

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            ' Nothing is drawn without a picture, a data provider and at least one record. The
            ' selection handles are drawn first, before the check on coincident points, so a
            ' selected study still shows its handles when both points are equal.
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Sub
            If moDP.NumRec = 0 Then Exit Sub

            Me.mfOri_X = fOri_X
            Me.mfOri_Y = fOri_Y
            Me.mfWidth = fWidth
            Me.mfHeight = fHeight

            If mbSelected Then
                DrawSelection()
            End If

            ' With both points equal the radius would be zero, so no arcs are drawn. This is the
            ' state right after the first press, before any mouse move.
            If (mfX1 = mfX2) And (mfY1 = mfY2) Then Exit Sub

            ' The old draw mode is saved so it can be put back at the end, because MouseMove and
            ' MouseUp each call Draw twice and the XOR erase only works if both calls use the same
            ' pen.
            nOldPCDDrawMode = moPCD.DrawMode
            nOldLineStyle = moSettings.lLineStyle
            ' While a drag is in progress, XOR mode makes the next identical draw erase this one.
            ' Once the mouse is released, the copy pen paints the study for good.
            moPCD.DrawMode = IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)

            ' This must come after DrawSelection, which leaves the picture in screen scale.
            moPCD.DrawScale = mlScale
            moPCD.ForeColor = moSettings.lColor
            moPCD.LineStyle = nOldLineStyle
            moPCD.LineWidth = moSettings.lLineWidth

            ' Calcul des coordonnees ecran
            fX1 = mfX1
            fY1 = mfY1
            fX2 = mfX2
            fY2 = mfY2

            ' Dessin des arcs de fibonacci
            Dim dXDev1 As Single
            Dim dYDev1 As Single
            Dim dXDev2 As Single
            Dim dYDev2 As Single
            Dim fDelta As Single
            Dim lIndex As Integer


            ' Radii are measured in device pixels, so the arcs stay round on screen no matter how
            ' price and bar offsets are scaled. For example, with point 1 at (100, 200) and point
            ' 2 at (130, 240), fDelta is sqrt(30² + 40²) = 50.
            dXDev1 = moPCD.XUserToDev(fX1, mlScale)
            dXDev2 = moPCD.XUserToDev(fX2, mlScale)
            dYDev1 = moPCD.YUserToDev(fY1, mlScale)
            dYDev2 = moPCD.YUserToDev(fY2, mlScale)

            fDelta = System.Math.Sqrt(((dXDev1 - dXDev2) ^ 2) + ((dYDev1 - dYDev2) ^ 2))
            ' Each ratio gives a square box centred on point 2 with half-side fDelta × ratio. In
            ' the example above, ratio 0.5 gives 25, so the box corners are (105, 265) and (155,
            ' 215). Ratio 0.382 gives 19.1 and ratio 0.618 gives 30.9.
            For lIndex = 0 To mafRatios.Length - 1

                ' The box corners are converted back to user coordinates because Arc takes user
                ' coordinates at the current scale.
                fX3 = moPCD.XDevToUser(dXDev2 - fDelta * mafRatios(lIndex), mlScale)
                fY3 = moPCD.YDevToUser(dYDev2 + fDelta * mafRatios(lIndex), mlScale)

                fX4 = moPCD.XDevToUser(dXDev2 + fDelta * mafRatios(lIndex), mlScale)
                fY4 = moPCD.YDevToUser(dYDev2 - fDelta * mafRatios(lIndex), mlScale)

                ' The same corners are kept in device units so DoSelection can test clicks against
                ' the arcs without converting again.
                mafDevArcs(lIndex, 0) = dXDev2 - fDelta * mafRatios(lIndex)
                mafDevArcs(lIndex, 1) = dYDev2 + fDelta * mafRatios(lIndex)
                mafDevArcs(lIndex, 2) = dXDev2 + fDelta * mafRatios(lIndex)
                mafDevArcs(lIndex, 3) = dYDev2 - fDelta * mafRatios(lIndex)

                ' The start and end angles are swapped depending on whether point 2 is below point
                ' 1 in price. This picks which half of each circle is drawn, so the arcs follow
                ' the direction of the move.
                If fY2 < fY1 Then
                    moPCD.Arc(fX3, fY3, fX4, fY4, 0, System.Math.PI, moSettings.lColor, 0, 0, 0)
                Else
                    moPCD.Arc(fX3, fY3, fX4, fY4, System.Math.PI, 0, moSettings.lColor, 0, 0, 0)
                End If
            Next lIndex


            ' The baseline between the two points is drawn dashed in the study color. DoSelection
            ' also accepts clicks on this baseline to grab the whole study.
            moPCD.LineStyle = enuLineStyle.enuLineStyleDash
            moPCD.Line(0, mfX1, mfY1, mfX2, mfY2, 0, moSettings.lColor)

            ' Restore screen scale and etc.

            moPCD.DrawScale = enuScales.enuScaleScreen
            ' The scale is set back to screen and the draw mode to its saved value, so later draws
            ' on the shared picture start from the usual state.
            moPCD.DrawMode = nOldPCDDrawMode

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            ' Only exceptions that the filter accepts are caught and logged, with the native stack
            ' text appended. Any other exception propagates to the caller.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub
    '*** Method *******************************************************************
    '* Name :  IOTGraph_GetProperties
    '* Method to get properties line.
    '********************************************************************************
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object
        Dim sNativeStack As String = String.Empty

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            ' Maps a property id to a value. Colors, style and width come from the settings
            ' object, and the X anchors are returned as dates rather than bar offsets.
            Select Case nPropId
                Case enuPCDGraphLine.PCDLINE_LINESTYLE
                    GetProperties = moSettings.lLineStyle

                Case enuPCDGraphLine.PCDLINE_LINEWIDTH
                    GetProperties = moSettings.lLineWidth

                Case enuPCDGraphLine.PCDLINE_COLOR
                    GetProperties = moSettings.lColor

                Case enuPCDGraphLine.PCDLINE_X1
                    ' Converting a bar offset to a date needs the data provider. Without one, the
                    ' current time is returned as a placeholder date.
                    If moDP IsNot Nothing Then
                        GetProperties = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        GetProperties = Now
                    End If

                Case enuPCDGraphLine.PCDLINE_X2
                    If moDP IsNot Nothing Then
                        GetProperties = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        GetProperties = Now
                    End If

                Case enuPCDGraphLine.PCDLINE_Y1
                    ' Y values are prices in user units and are returned as they are.
                    GetProperties = mfY1

                Case enuPCDGraphLine.PCDLINE_Y2
                    GetProperties = mfY2

                Case enuPCDGraphLine.PCDLINE_TAG
                    GetProperties = moSettings.lTag

                Case enuPCDGraphGeneric.PCDGRA_GRAPH_TYPE
                    GetProperties = moSettings.GraphType

                Case enuPCDGraphGeneric.PCDGRA_CHART_ZONE
                    GetProperties = moSettings.nChartZone

                Case enuPCDGraphGeneric.PCDGRA_PERIODICITY
                    GetProperties = moSettings.nPeriod

                Case enuPCDGraphGeneric.PCDGRA_COMPRESSION
                    GetProperties = moSettings.nCompression

                Case enuPCDGraphGeneric.PCDGRA_EXCHANGE
                    GetProperties = moSettings.sTPExchange

                Case enuPCDGraphGeneric.PCDGRA_SAT
                    GetProperties = moSettings.bShowAcrossTimeframes

                Case Else
                    ' Unknown ids return 0 instead of raising an error.
                    GetProperties = 0

            End Select

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function
    '*** Method *******************************************************************
    '* Name : IOTGraph_GetSettings : returns settings string
    '* Get settings
    '********************************************************************************
    Public Overrides Function GetSettings() As Byte()
        Dim sNativeStack As String = String.Empty

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            ' An empty study produces no settings blob, so callers get Nothing and may skip saving
            ' it.
            If Me.IsEmpty Then
                GetSettings = Nothing
                Exit Function
            End If

            If moDP IsNot Nothing Then
                ' The anchor dates are refreshed only when the chart's timeframe matches the
                ' study's own. Under any other timeframe the previously stored dates are kept,
                ' which avoids converting offsets that belong to a different bar size.
                If (moDP.Periodicity = moSettings.nPeriod) AndAlso (moDP.Compression = moSettings.nCompression) Then
                    moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX2 = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                End If

                ' Prices do not depend on the timeframe, so they are copied whenever a data
                ' provider is present.
                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2
            End If
            ' CByte turns True into a nonzero byte and False into 0. SetSettings reads any nonzero
            ' value back as True.
            moSettings.nRealLine = CByte(mbRealLine)

            ' The serialized settings carry the anchors, timeframe, style and tag, which
            ' SetSettings and Initialize restore later.
            GetSettings = moSettings.WriteToBinary()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    '*** Method *******************************************************************
    '* Name : IOTGraph_GetTag : Get study tag
    '* Get graph tag
    '********************************************************************************
    Public Overrides Function GetTag() As Object
        Dim sNativeStack As String = String.Empty

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            ' The tag is opaque to this class. It is only stored in and read from the settings
            ' object.
            GetTag = moSettings.lTag

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    '*** Method *******************************************************************
    '* Name : Initialize : Initialize current study object
    '*
    '********************************************************************************
    Public Overrides Sub Initialize(ByVal oPicture As EldeLin.IOTPicture, ByVal oGraphManager As EldeLin.IOTGraphManager, ByVal oDP As EldeLin.COTDPBase)
        Dim abySettings() As Byte
        Dim sNativeStack As String = String.Empty
        Dim oTemp As Object

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            ' Retrieve data provider object
            '------------------------------
            moDP = oDP
            ' The picture is stored before the data-provider check, so a study initialized without
            ' data still keeps its drawing surface.
            moPCD = oPicture
            If moDP Is Nothing Then Exit Sub

            '*** Feeling internal variables for DrawLines() ***
            '--------------------------------------------------
            If Not mbRealLine Then  'non drawing phase
                ' A study not yet drawn takes its look from the picture's defaults for this graph
                ' type. Only color, style, width and the across-timeframes flag are copied;
                ' anchors are left alone. Without defaults it falls back to the palette's
                ' graph-line color.
                If moPCD.GetDefaultSettings(moSettings.GraphType, oTemp) Then
                    abySettings = CType(oTemp, Byte())
                    SetDefaultSettings(abySettings)
                    oTemp = abySettings
                Else
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
                End If

                ' A new study records the chart's current periodicity, compression and exchange as
                ' its own timeframe. Later date conversions and the IsOutdated checks use these
                ' values.
                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
            Else    ' drawing phase
                ' A zero OLE date marks an unset anchor. Only when both anchors are set are the
                ' points rebuilt from dates and prices; otherwise the study reverts to not drawn,
                ' so the next press creates it again.
                If (moSettings.dX1 <> Date.FromOADate(0)) And (moSettings.dX2 <> Date.FromOADate(0)) Then
                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfY1 = moSettings.fY1
                    mfY2 = moSettings.fY2
                Else
                    mbRealLine = False
                End If
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub
    '*** Method *******************************************************************
    '* Name : IOTGraph_IsEmpty : returns isEmpty Variable
    '* The line has been drawn
    '********************************************************************************
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            'if error then it captures some native exceptions
            'and logs the stack as well as the native stack (if available)
            Dim sNativeStack As String = String.Empty

            Try
                ' A study counts as empty only when a data provider exists, it is not selected,
                ' and either an X offset is zero or negative or both points coincide. With no data
                ' provider this always returns False.
                IsEmpty = (moDP IsNot Nothing) And (Not mbSelected) And _
                          ((mfX1 <= 0) Or (mfX2 <= 0) Or ((mfX1 = mfX2) And (mfY1 = mfY2)))

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    '*** Method *******************************************************************
    '* Name : IOTGraph_IsOutdated : check if graph coordinates
    '*  are outside specified coords, handles rhs and computes the
    '*  new coordinates if required. In case of error return True
    '*
    '********************************************************************************
    Public Overrides Function IsOutdated(ByVal oDP As EldeLin.COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean
        Dim bBegin_InGraph As Boolean
        Dim bEnd_InGraph As Boolean
        Dim oMinGCoord As EldeLin.TypePoint
        Dim oMaxGCoord As EldeLin.TypePoint
        Dim oTemp As EldeLin.TypePoint
        Dim oTemp1 As EldeLin.TypePoint
        Dim oTemp2 As EldeLin.TypePoint
        Dim oTemp3 As EldeLin.TypePoint
        Dim sNativeStack As String = String.Empty

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            ' Make sure our borders are MinX,MaxX
            If dMinX > dMaxX Then
                ' Swapping makes sure dMinX is not after dMaxX, so the range test below works
                ' whichever order the caller passed.
                Dim dTemp As Date
                dTemp = dMinX
                dMinX = dMaxX
                dMaxX = dTemp
            End If

            ' The passed corners are normalised into a min/max rectangle in bar offsets and
            ' prices. It is the visible area that the stored points are tested against.
            oMinGCoord.dX = System.Math.Min(fX1, fX2)
            oMinGCoord.dY = System.Math.Min(fY1, fY2)
            oMaxGCoord.dX = System.Math.Max(fX1, fX2)
            oMaxGCoord.dY = System.Math.Max(fY1, fY2)

            With moSettings
                ' If either stored date falls outside the date range, the study is reported
                ' outdated at once. The same happens on a tick timeframe, where compression is
                ' zero or less, so those charts always go through the data manager's check.
                If (.dX1 < dMinX) Or (.dX1 > dMaxX) Or (.dX2 < dMinX) Or (.dX2 > dMaxX) Then
                    IsOutdated = True
                    Exit Function
                End If

                ' Check Graph Timeframe if required
                '-----------------------------------
                If .nCompression <= 0 Then
                    ' Tick Graph Else call data manager check every time
                    IsOutdated = True
                    Exit Function
                End If

                ' Check TimeFrame
                '-----------------
                If .bShowAcrossTimeframes Then
                    ' With the across-timeframes flag, dates are mapped with the chart's current
                    ' timeframe; without it, with the study's own stored timeframe. The same pair
                    ' is used again further down when clipped points are turned back into dates.
                    oTemp1.dX = oDP.ConvertDateToTBO(.dX1, oDP.Periodicity, oDP.Compression)
                    oTemp1.dY = .fY1
                    oTemp2.dX = oDP.ConvertDateToTBO(.dX2, oDP.Periodicity, oDP.Compression)
                    oTemp2.dY = .fY2
                Else
                    oTemp1.dX = oDP.ConvertDateToTBO(.dX1, .nPeriod, .nCompression)
                    oTemp1.dY = .fY1
                    oTemp2.dX = oDP.ConvertDateToTBO(.dX2, .nPeriod, .nCompression)
                    oTemp2.dY = .fY2
                End If

                ' The last argument of PointInRect is passed as True in both tests.
                bBegin_InGraph = OSUtility.modGraphUtils.PointInRect(oTemp1, oMinGCoord, oMaxGCoord, True)
                bEnd_InGraph = OSUtility.modGraphUtils.PointInRect(oTemp2, oMinGCoord, oMaxGCoord, True)

                ' If begin or end is in graph then no need to recompute it
                '----------------------------------------------------------
                If bBegin_InGraph Or bEnd_InGraph Then
                    ' If either endpoint is already inside the visible area, the stored
                    ' coordinates are kept as they are.
                    IsOutdated = False
                    Exit Function
                End If

            End With

            ' Check intersection from Begin_DP to End_DP
            '-------------------------------------------
            If OSUtility.modGraphUtils.IntersectLineRect(oTemp1, oTemp2, oMinGCoord, oMaxGCoord, oTemp, oTemp3) Then
                ' Both endpoints are outside, but the segment crosses the visible area. The stored
                ' dates and prices are replaced by the two crossing points, so only the visible
                ' part is kept. Only the settings object changes here, not the mfX and mfY fields.
                With moSettings
                    If .bShowAcrossTimeframes Then
                        .dX1 = oDP.ConvertTBOToDate(oTemp.dX, oDP.Periodicity, oDP.Compression)
                        .dX2 = oDP.ConvertTBOToDate(oTemp3.dX, oDP.Periodicity, oDP.Compression)
                    Else
                        .dX1 = oDP.ConvertTBOToDate(oTemp.dX, .nPeriod, .nCompression)
                        .dX2 = oDP.ConvertTBOToDate(oTemp3.dX, .nPeriod, .nCompression)
                    End If

                    ' The clipped prices replace the stored prices, so the stored line changes as
                    ' well as its dates.
                    .fY1 = oTemp.dY
                    .fY2 = oTemp3.dY
                End With

                IsOutdated = False
            Else    ' If they don't cross then
                ' Could be because both outside
                ' If the period does not change
                ' Then graph is empty
                If (moSettings.nPeriod <> oDP.Periodicity) OrElse (moSettings.nCompression <> oDP.Compression) Then
                    ' The segment misses the area completely. Under a different timeframe the
                    ' study is kept (False), because the miss may come from the conversion. Under
                    ' the same timeframe it is reported outdated (True).
                    IsOutdated = False
                Else
                    IsOutdated = True
                End If
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function
    '*** Method *******************************************************************
    '* Name : IOTGraph_MouseDown : Manage MouseDown in PictureControl
    '*  Used for drawing and creating and on Sub Objects
    '*
    '********************************************************************************
    Public Overrides Function MouseDown(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim nSelect As enuSelect
        Dim sNativeStack As String = String.Empty

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            ' The zone rectangle is remembered because MouseMove and MouseUp redraw with it.
            Me.mfOri_X = fOri_X
            Me.mfOri_Y = fOri_Y
            Me.mfWidth = fWidth
            Me.mfHeight = fHeight

            If (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Function

            ' A press that arrives while a drag is still open first finishes that drag through
            ' MouseUp, so the XOR image is erased and any change is reported before a new
            ' selection starts.
            If mbMouseIn Then
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            ' The hit test runs for every button, so right clicks also update the selection state
            ' returned below.
            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)

            ' A bitwise test on the button mask: any combination that includes the left button
            ' starts a drag.
            If nButton And enuMouseButtons.enuLeftButton Then
                ' The original points are saved so MouseUp can tell whether the drag changed
                ' anything.
                mfX1Orig = mfX1
                mfX2Orig = mfX2
                mfY1Orig = mfY1
                mfY2Orig = mfY2
                mnSelect = nSelect
                mbMouseIn = mnSelect
                ' The press point in user coordinates is the reference for the first MouseMove's
                ' whole-study translation.
                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)

                '*** Trend Line is not really yet created (drawing phase) ***
                If Not mbRealLine Then
                    ' The first left press creates the study: both points are put at the press
                    ' position, and the next moves drag point 2 away from point 1, because
                    ' DoSelection returned point 2.
                    mbRealLine = True
                    mfX1 = mfX
                    mfX2 = mfX
                    mfY1 = mfY
                    mfY2 = mfY
                End If
            End If
            ' The enum is converted to Boolean, so any hit returns True. Setting Selected repaints
            ' the handles only if the selection state changes.
            MouseDown = nSelect
            Selected = nSelect

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    '*** Method *******************************************************************
    '* Name :  IOTGraph_MouseMove : Manage MouseMove in chart area
    '* MouseMove : Manage MouseMove in PictureControl :
    '*    for drawing, moving, and resizing operations
    '********************************************************************************
    Public Overrides Function MouseMove(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim fXUser As Single
        Dim fYUser As Single
        Dim sNativeStack As String = String.Empty

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            ' Moves are ignored unless a left press grabbed some part of the study.
            If (Not mbMouseIn) Or (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Function

            MouseMove = True
            ' In XOR mode this first draw erases the shape painted by the previous move or press,
            ' before the points change.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            Dim bPriceMagnet As Boolean

            ' The price magnet is applied only when a single anchor is dragged. Translating the
            ' whole study keeps its exact offset.
            bPriceMagnet = moPCD.PriceMagnet And ((mnSelect = enuSelect.enuSelectPoint1) Or (mnSelect = enuSelect.enuSelectPoint2))
            moPCD.PointDevToUser(fX, fY, fXUser, fYUser, bPriceMagnet, mlScale)

            ' Whether one point is set or both are shifted depends on the part chosen at mouse
            ' down.
            Select Case mnSelect
                Case enuSelect.enuSelectPoint1
                    mfX1 = fXUser
                    mfY1 = fYUser
                Case enuSelect.enuSelectPoint2
                    mfX2 = fXUser
                    mfY2 = fYUser
                Case enuSelect.enuSelectAll
                    ' Both points move by the mouse delta since the last event. For example, with
                    ' mfX at 10 and the mouse now at 12, X1 and X2 each grow by 2, so the study's
                    ' shape is preserved.
                    mfX1 = mfX1 + (fXUser - mfX)
                    mfY1 = mfY1 + (fYUser - mfY)
                    mfX2 = mfX2 + (fXUser - mfX)
                    mfY2 = mfY2 + (fYUser - mfY)
            End Select
            '*** Memorize last values ***
            mfX = fXUser
            ' The current position becomes the reference for the next move's delta.
            mfY = fYUser

            ' This second XOR draw paints the shape at its new position.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    '*** Method *******************************************************************
    '* Name : IOTGraph_MouseUp : Manage MouseUp in PictureControl
    '*
    '********************************************************************************
    Public Overrides Function MouseUp(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim sNativeStack As String = String.Empty

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            ' MouseUp does nothing unless a drag is open, so a stray release or a second call from
            ' MouseDown is harmless.
            If (Not mbMouseIn) Or (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Function

            ' Erases the last XOR image. mbMouseIn is cleared right after it, so the next Draw
            ' switches to the copy pen.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mbMouseIn = False
            ' X offsets are snapped to whole bars. Math.Round rounds halves to even, so 41.6
            ' becomes 42 and 2.5 becomes 2.
            mfX1 = System.Math.Round(mfX1)
            mfX2 = System.Math.Round(mfX2)

            ' Paints the final shape with the copy pen at the snapped positions.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mnSelect = enuSelect.enuSelectNone

            ' The picture is told about the change only when some point differs from the snapshot
            ' taken at mouse down, so a click without movement triggers no change event.
            If mfX1Orig <> mfX1 Or mfX2Orig <> mfX2 Or mfY1Orig <> mfY1 Or mfY2Orig <> mfY2 Then
                moPCD.GraphChange(Me)
            End If
            ' True is returned whenever an open drag was ended, whether or not the points moved.
            MouseUp = True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function
    '*** Method *******************************************************************
    '* Name : IOTGraph_Name : Get graph name (used in Z order listbox)
    '*
    '* Get graph name
    '********************************************************************************
    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sNativeStack As String = String.Empty

            'if error then it captures some native exceptions
            'and logs the stack as well as the native stack (if available)
            Try
                Dim sTemp As String

                ' The name shown in lists is the class name followed by the chart symbol when a
                ' data provider is attached.
                sTemp = "CDrawFibonacciArc: "
                If moDP IsNot Nothing Then sTemp = sTemp & moDP.Symbol

                Name = sTemp

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property


    '*** Method *******************************************************************
    '* Name : IOTGraph_Selected : Get or set selected var
    '*
    '* Get graph selected value
    '********************************************************************************
    Public Overrides Property Selected() As Boolean
        Get
            'if error then it captures some native exceptions
            'and logs the stack as well as the native stack (if available)
            Dim sNativeStack As String = String.Empty

            Try
                ' Reads mbSelected, the value last set, also after mouse up.
                Selected = mbSelected

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Dim bDoDraw As Boolean
            ' The handles are redrawn only on an actual change, so setting the same value twice
            ' draws nothing.
            bDoDraw = (mbSelected <> Value)
            mbSelected = Value
            If bDoDraw Then
                DrawSelection()
            End If
        End Set
    End Property

    '*** Method *******************************************************************
    '* Name : IOTGraph_SetProperties : Set properties
    '* Method to set properties line.
    '********************************************************************************
    Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal Value As Object)
        Dim sNativeStack As String = String.Empty
        Dim bRefresh As Boolean

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            ' Option Strict is off, so Value is converted implicitly to each target's type. A
            ' value that cannot be converted raises an exception.
            Select Case nPropId
                Case enuPCDGraphLine.PCDLINE_LINESTYLE
                    moSettings.lLineStyle = Value

                Case enuPCDGraphLine.PCDLINE_LINEWIDTH
                    moSettings.lLineWidth = Value

                Case enuPCDGraphLine.PCDLINE_COLOR
                    moSettings.lColor = Value

                Case enuPCDGraphLine.PCDLINE_X1
                    If moDP IsNot Nothing Then
                        ' X anchors arrive as dates and are converted to bar offsets using the
                        ' study's timeframe settings. Without a data provider they are ignored.
                        mfX1 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    End If

                Case enuPCDGraphLine.PCDLINE_X2
                    If moDP IsNot Nothing Then
                        mfX2 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    End If

                Case enuPCDGraphLine.PCDLINE_Y1
                    mfY1 = Value

                Case enuPCDGraphLine.PCDLINE_Y2
                    mfY2 = Value

                Case enuPCDGraphLine.PCDLINE_TAG
                    moSettings.lTag = Value

                Case enuPCDGraphGeneric.PCDGRA_GRAPH_TYPE
                    moSettings.GraphType = Value

                Case enuPCDGraphGeneric.PCDGRA_CHART_ZONE
                    moSettings.nChartZone = Value

                Case enuPCDGraphGeneric.PCDGRA_PERIODICITY
                    moSettings.nPeriod = Value

                Case enuPCDGraphGeneric.PCDGRA_COMPRESSION
                    moSettings.nCompression = Value

                Case enuPCDGraphGeneric.PCDGRA_EXCHANGE
                    moSettings.sTPExchange = Value

                Case enuPCDGraphGeneric.PCDGRA_SAT
                    ' Only a change of the across-timeframes flag asks the picture to refresh,
                    ' because it changes how the stored dates map onto the chart.
                    moSettings.bShowAcrossTimeframes = Value
                    bRefresh = True

                ' Symbol and investor-mode ids are accepted but have no effect on this study.
                Case enuPCDGraphGeneric.PCDGRA_SYMBOL

                Case enuPCDGraphGeneric.PCDGRA_INVESTOR_MODE

            End Select

            If bRefresh And (moPCD IsNot Nothing) Then
                moPCD.GraphChange(Me)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    '*** Method *******************************************************************
    '* Name : IOTGraph_SetSettings : Set settings string
    '* Set settings
    '********************************************************************************
    Public Overrides Sub SetSettings(ByVal oValue() As Byte)
        Dim sNativeStack As String = String.Empty

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            ' The blob is loaded into the existing settings object, so fields it does not cover
            ' keep their earlier values.
            moSettings.LoadFromBinary(oValue)

            mbRealLine = moSettings.nRealLine
            ' The points are rebuilt only for a study that was drawn, with a data provider present
            ' and both anchor dates set. Otherwise mfX and mfY keep their earlier values.
            If (mbRealLine) And (moDP IsNot Nothing) And (moSettings.dX1 <> Date.FromOADate(0)) And (moSettings.dX2 <> Date.FromOADate(0)) Then
                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfY1 = moSettings.fY1
                mfY2 = moSettings.fY2
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub
    '*** Method *******************************************************************
    '* Name : IOTGraph_SetTag : Set graph tag
    '* Set graph tag
    '********************************************************************************
    Public Overrides Sub SetTag(ByVal oValue As Object)
        Dim sNativeStack As String = String.Empty

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            moSettings.lTag = oValue

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub
    '*** Method *******************************************************************
    '* Name : IOTGraph_Type : Returns OT Graph type
    '*
    '*
    '********************************************************************************
    Public Overrides ReadOnly Property Type() As EldeLin.enuGraphType
        Get
            'if error then it captures some native exceptions
            'and logs the stack as well as the native stack (if available)
            Dim sNativeStack As String = String.Empty

            Try
                ' Always reports the Fibonacci arc graph type.
                Type = enuGraphType.enuGraphTypeFibonacciArc

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property
#End Region
    '********************************************************************************
    '********************************************************************************
    '****               DRAWING TOOLS SPECIFIC FUNCTIONS                             ****
    '********************************************************************************
    '********************************************************************************

#Region "Drawing Tool Specific Interface"
    '*** Method *******************************************************************
    '* Name : IOTGraph_Delete : Check if point on graph part
    '*       returns if graph was hit during delete
    '*
    '********************************************************************************
    Public Overrides Function [Delete](ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Dim nSelect As enuSelect
        Dim sNativeStack As String = String.Empty

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            ' With no picture or data provider, False is returned.
            If (moPCD Is Nothing) Or (moDP Is Nothing) Then Exit Function

            ' Handle boxes are turned off, so only the baseline and the arcs count as hits. A
            ' study not yet drawn still reports a hit, because DoSelection then returns point 2.
            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)
            Delete = (nSelect <> enuSelect.enuSelectNone)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    '*** Method *******************************************************************
    '* Name : IOTGraph_DoSettings
    '* Description :
    '*      Method called when the user selects "Settings..." in the popup menu
    '*
    '********************************************************************************

    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean
        Dim oFrmSet As frmTrendLineSet
        Dim sNativeStack As String = String.Empty

        'if error then it captures some native exceptions
        'and logs the stack as well as the native stack (if available)
        Try
            ' The trend-line settings form is used for this study too, with a title changed for
            ' Fibonacci arcs.
            oFrmSet = New frmTrendLineSet()

            oFrmSet.Initialize(Me, moPCD)
            oFrmSet.Text = EldeLin.modLocalize.TL("Fibonacci Arc Study Settings")

            ' The dialog is modal, so SettingsChanged is read only after the user has closed it.
            oFrmSet.ShowDialog()

            ' The caller learns whether anything changed, and the form is disposed whatever the
            ' result.
            DoSettings = oFrmSet.SettingsChanged
            oFrmSet.Dispose()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function
#End Region


    '********************************************************************************
    '********************************************************************************
    '****                      CDrawFibonacciArc PRIVATE AREA                       ****
    '********************************************************************************
    '********************************************************************************

#Region "Private functions"

    '*** Method *******************************************************************
    '* Name : DrawSelection : Draw selection handles
    '*
    '********************************************************************************
    Private Sub DrawSelection()
        Dim fX1 As Single
        Dim fY1 As Single
        Dim fX2 As Single
        Dim fY2 As Single
        Dim nOldLineStyle As EldeLin.enuLineStyle
        Dim nOldLineWidth As Short
        Dim nOldPCDDrawMode As EldeLin.enuPCDDrawMode

        ' Anchor positions are converted with the study's scale, while the handles are drawn in
        ' screen scale, so both handle positions are worked out before the scale changes.
        fX1 = moPCD.XUserToDev(mfX1, mlScale)
        fY1 = moPCD.YUserToDev(mfY1, mlScale)
        fX2 = moPCD.XUserToDev(mfX2, mlScale)
        fY2 = moPCD.YUserToDev(mfY2, mlScale)

        ' Save drawmode and line
        nOldPCDDrawMode = moPCD.DrawMode
        ' The picture's draw mode, line style and width are saved and restored. The picture's
        ' scale and color are left changed, which Draw counts on by setting its own scale
        ' afterwards.
        nOldLineStyle = moPCD.LineStyle
        nOldLineWidth = moPCD.LineWidth

        ' Set drawmode
        moPCD.DrawMode = IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)

        ' Set line
        moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
        ' The handles use a thin solid pen whatever the study's style, so they stay visible on
        ' dashed or thick studies.
        moPCD.LineWidth = 1
        moPCD.ForeColor = moSettings.lColor

        ' Draw selection points
        moPCD.DrawScale = enuScales.enuScaleScreen

        ' Each handle is a 6x6 box (enuLineFlags.B) centred on an anchor, drawn in the color
        ' returned by HighLightColor for the background. DoSelection uses the same ±3 pixel range
        ' to hit the handles.
        moPCD.Line(enuLineFlags.B, fX1 - 3, fY1 - 3, fX1 + 3, fY1 + 3, 0, OSUtility.modGraphUtils.HighLightColor(moPCD.BackColor))
        moPCD.Line(enuLineFlags.B, fX2 - 3, fY2 - 3, fX2 + 3, fY2 + 3, 0, OSUtility.modGraphUtils.HighLightColor(moPCD.BackColor))

        moPCD.LineStyle = nOldLineStyle
        moPCD.LineWidth = nOldLineWidth
        moPCD.DrawMode = nOldPCDDrawMode

    End Sub

    '*** Method *******************************************************************
    '* Name : SetDefaultSettings : set default settings other than screen position
    '********************************************************************************
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)
        Dim oDefault As CDrawsettingsFibonacciArc

        ' The defaults are loaded into a separate settings object so that only the look is copied
        ' onto this study, leaving its own anchors, timeframe and tag unchanged.
        oDefault = New CDrawsettingsFibonacciArc
        oDefault.LoadFromBinary(abySettings)

        With moSettings
            .lColor = oDefault.lColor
            .lLineStyle = oDefault.lLineStyle
            .lLineWidth = oDefault.lLineWidth
            .bShowAcrossTimeframes = oDefault.bShowAcrossTimeframes
        End With
    End Sub

    '*** Method *******************************************************************
    '* Name : DoSelection : Check if point on graph part
    '*
    '********************************************************************************
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect
        Dim fX1 As Single
        Dim fY1 As Single
        Dim fX2 As Single
        Dim fY2 As Single
        Dim fMiX As Single
        Dim fMaX As Single
        Dim fMiY As Single
        Dim fMaY As Single

        ' None is the result for a click outside the zone or one that hits nothing.
        DoSelection = enuSelect.enuSelectNone

        ' Before the study exists, any click is treated as grabbing point 2, which MouseDown uses
        ' to start a new study.
        If Not mbRealLine Then
            DoSelection = enuSelect.enuSelectPoint2
            Exit Function
        End If

        ' Anchors are converted to device units so the pixel tolerances below are independent of
        ' zoom.
        fX1 = moPCD.XUserToDev(mfX1, mlScale)
        fY1 = moPCD.YUserToDev(mfY1, mlScale)
        fX2 = moPCD.XUserToDev(mfX2, mlScale)
        fY2 = moPCD.YUserToDev(mfY2, mlScale)
        ' The zone rectangle is built from origin plus size, and Min/Max below let it work even if
        ' width or height is negative.
        fMiX = fOri_X
        fMiY = fOri_Y
        fMaX = fOri_X + fWidth
        fMaY = fOri_Y + fHeight

        If (x >= System.Math.Min(fMiX, fMaX)) And (x <= System.Math.Max(fMiX, fMaX)) And _
           ((y >= System.Math.Min(fMiY, fMaY)) And (y <= System.Math.Max(fMiY, fMaY))) Then
            ' Point 1 is tested before point 2, so when the handles overlap, point 1 is chosen.
            If ((bBoxes) And (System.Math.Abs(x - fX1) <= 3) And (System.Math.Abs(y - fY1) <= 3)) Then
                DoSelection = enuSelect.enuSelectPoint1
            ElseIf ((bBoxes) And (System.Math.Abs(x - fX2) <= 3) And (System.Math.Abs(y - fY2) <= 3)) Then
                DoSelection = enuSelect.enuSelectPoint2
            ElseIf OSUtility.modGraphUtils.PointOnLine(x, y, fX1, fY1, fX2, fY2, 4) Then
                DoSelection = enuSelect.enuSelectAll
            Else
                ' The arcs are tested against the bounding boxes cached by the last Draw, so a
                ' click is matched to what was last painted. Before any Draw, every cached box is
                ' all zeros.
                For lIndex As Integer = 0 To (mafRatios.Length - 1)
                    If OSUtility.modGraphUtils.PointOnArc(x, y, mafDevArcs(lIndex, 0), mafDevArcs(lIndex, 1), mafDevArcs(lIndex, 2), mafDevArcs(lIndex, 3), 4) Then
                        DoSelection = enuSelect.enuSelectAll
                        Exit For
                    End If
                Next lIndex
            End If
        End If
    End Function

#End Region

    ''' <summary>
    ''' Settings, ratios and the arc cache are created here, so every other method can rely on them
    ''' existing.
    ''' </summary>
    Public Sub New()
        moSettings = New CDrawsettingsFibonacciArc
        ' Fibonacci arc ratios, as parts of the distance from point 1 to point 2.
        mafRatios = New Single() {0.382F, 0.5F, 0.618F}
        ' The array is sized from the ratio count with four columns per arc, so adding a ratio
        ' needs no other change to Draw or DoSelection.
        ReDim mafDevArcs(mafRatios.Length - 1, 3)
    End Sub

End Class
