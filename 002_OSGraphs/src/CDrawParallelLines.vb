' Draws a chart object made of two parallel lines (a base segment between two points and a copy
' shifted vertically by a distance) and lets the user place, reshape, offset and move it with the
' mouse. Endpoint X values are kept as bar offsets for the current data series, while Y values and
' the distance are in price units; these are converted to and from dates when settings are saved
' to or loaded from a byte array. MouseDown hit-tests through DoSelection and snapshots the
' geometry. MouseMove erases and redraws with an XOR pen while changing the selected part, and
' MouseUp rounds the X values, redraws solidly and reports any change to the picture. Initialize
' or SetSettings must bind a data provider before stored dates can become offsets.
Imports System.Math
Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports OSUtility.modGraphUtils
Imports EldeLin.modDatesTimes
Imports EldeLin.enuDPDataTypes


''' <summary>
'''   Draws  Parallel Lines
''' </summary>
<ComClass("55D10A9D-F8AF-4DAF-BBC5-2D53919CBCEA", "3CF9BA16-4597-4EC7-98AF-FA168AAEFC9C")> _
Public Class CDrawParallelLines
    Inherits CGraphBase

#Region "Variable declarations"
    ''' <summary>
    ''' Picture surface that does all coordinate conversion and drawing; Draw, the mouse handlers
    ''' and Delete do nothing while it is Nothing.
    ''' </summary>
    Private moPCD As IOTPicture

    ''' <summary>
    ''' Part of the object hit by DoSelection and dragged by MouseMove; enuSelectNone comes first,
    ''' so it is 0 and converts to False, which Delete relies on.
    ''' </summary>
    Private Enum enuSelect
        enuSelectNone
        enuSelectPoint1
        enuSelectPoint2
        enuSelectDistance
        enuSelectAll
    End Enum

    ''' <summary>
    ''' Drag target chosen at MouseDown and reset to none by MouseUp. DrawSelection also reads it,
    ''' to put the boxes on the offset line while a distance drag is active.
    ''' </summary>
    Private mnSelect As enuSelect
    Private mbSelected As Boolean
    ''' <summary>
    ''' False until the first left click places the line; while False, DoSelection reports
    ''' enuSelectPoint2 for any point, so the first drag stretches a new line from the click. Saved
    ''' and restored through nRealLine.
    ''' </summary>
    Private mbRealLine As Boolean
    ''' <summary>
    ''' True between a MouseDown that hit the object and the matching MouseUp; it switches Draw and
    ''' DrawSelection to the XOR pen, so drawing the same image twice erases it.
    ''' </summary>
    Private mbMouseIn As Boolean
    Private moSettings As CDrawSettingsParallelLines

    ' Real coordinates
    Private mfX1 As Single
    ''' <summary>
    ''' X values here are bar offsets, turned into dates and back with ConvertTBOToDate and
    ''' ConvertDateToTBO; Y values are in chart user units.
    ''' </summary>
    Private mfX2 As Single
    Private mfY1 As Single
    Private mfY2 As Single
    ''' <summary>
    ''' Vertical offset of the second line in Y user units; 0 means unset, and Draw then replaces it
    ''' with the height of 50 device units.
    ''' </summary>
    Private mfDistance As Single

    Private mfSlope As Single
    ' Original values
    Private mfX1Orig As Single
    ''' <summary>
    ''' Snapshot taken at MouseDown and compared at MouseUp, so GraphChange is raised only when the
    ''' drag changed something.
    ''' </summary>
    Private mfX2Orig As Single
    Private mfY1Orig As Single
    Private mfY2Orig As Single
    Private mfDistanceOrig As Single
    ' Coordinates used while drawing
    Private mfX As Single
    ''' <summary>
    ''' Last pointer position in user units; MouseMove applies the difference from it for distance
    ''' and whole-object drags.
    ''' </summary>
    Private mfY As Single
    ''' <summary>
    ''' Last chart rectangle passed to Draw or MouseDown, reused by MouseMove and MouseUp, which
    ''' redraw without being given one.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single

#End Region

    ''' <summary>
    ''' Renders both lines in the current scale, drawing the selection boxes first when selected.
    ''' During a drag MouseMove and MouseUp call it in pairs: with the XOR pen the first call erases
    ''' the previous image and the second paints the new one, so the geometry must change only
    ''' between the two calls.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                          ByVal fWidth As Single, ByVal fHeight As Single, _
                          ByVal nStartRec As Integer, ByVal nEndRec As Integer)

        Const sPROCEDURE As String = "Draw"

        Dim sSource As String

        sSource = String.Empty

        Try
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Sub
            If moDP.NumRec = 0 Then Exit Sub
            ' Kept so the mouse handlers can later redraw with the same rectangle.
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight
            ' DrawSelection switches DrawScale to screen itself, so it runs before DrawScale is
            ' set to mlScale for the lines.
            If mbSelected Then
                DrawSelection()
            End If

            ' A zero-length segment draws no lines, as happens right after the first click
            ' collapses both endpoints onto one point.
            If mfX1 = mfX2 And mfY1 = mfY2 Then
                Exit Sub
            End If

            mfSlope = CSng((mfY2 - mfY1) / (mfX2 - mfX1))

            Dim nDrawMode As enuPCDDrawMode
            Dim nLineStyle As enuLineStyle

            nDrawMode = moPCD.DrawMode
            nLineStyle = moSettings.lLineStyle

            ' XOR while dragging so the paired calls erase and redraw; copy pen for a normal
            ' repaint.
            moPCD.DrawMode = IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)
            moPCD.DrawScale = mlScale
            moPCD.ForeColor = moSettings.lColor
            moPCD.LineStyle = nLineStyle
            moPCD.LineWidth = moSettings.lLineWidth

            ' Default spacing is the user-unit height of 50 device units, e.g. if device 0 maps to
            ' price 120 and device 50 to price 110, the distance becomes -10. A distance dragged
            ' to exactly 0 is also replaced here.
            If mfDistance = 0 Then
                mfDistance = moPCD.YDevToUser(50, mlScale) - moPCD.YDevToUser(0, mlScale)
            End If

            ' Base segment first, then the same segment shifted by mfDistance in Y only, so both
            ' lines keep the same slope and X range.
            moPCD.Line(CShort(0), mfX1, mfY1, mfX2, mfY2, 0, moSettings.lColor)
            moPCD.Line(CShort(0), mfX1, mfY1 + mfDistance, mfX2, mfY2 + mfDistance, 0, moSettings.lColor)
            ' Only DrawScale and the draw mode are put back; colour, style and width stay as set
            ' above.
            moPCD.DrawScale = enuScales.enuScaleScreen

            moPCD.DrawMode = nDrawMode

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            ' Reached only when FilterNativeException returns True for the exception; any other
            ' exception propagates to the caller, as in the other members with this catch.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns a property by numeric id: 100 to 102 give line style, width and colour, 103 and 104
    ''' the endpoint offsets as dates, 105 and 106 the endpoint prices, 107 the tag, plus the shared
    ''' enuSettings ids. Id 108 always gives False and unknown ids give 0.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object
        Dim sSource As String

        sSource = String.Empty

        Try
            Select Case nPropId
                Case 100
                    GetProperties = moSettings.lLineStyle
                Case 101
                    GetProperties = moSettings.lLineWidth
                Case 102
                    GetProperties = moSettings.lColor
                Case 103
                    ' Without a data provider no offset can be turned into a date, so the current
                    ' time is returned instead.
                    If Not (moDP Is Nothing) Then
                        GetProperties = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        GetProperties = Now
                    End If
                Case 104
                    If Not (moDP Is Nothing) Then
                        GetProperties = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        GetProperties = Now
                    End If
                Case 105
                    GetProperties = mfY1
                Case 106
                    GetProperties = mfY2
                Case 107
                    GetProperties = moSettings.lTag
                Case enuSettings.enuGraphType
                    GetProperties = moSettings.GraphType
                Case enuSettings.enuChartZone
                    GetProperties = moSettings.nChartZone
                Case enuSettings.enuPeriod
                    GetProperties = moSettings.nPeriod
                Case enuSettings.enuCompression
                    GetProperties = moSettings.nCompression
                Case enuSettings.enuTPExchange
                    GetProperties = moSettings.sTPExchange
                Case enuSettings.enuAcrossTimeframes
                    GetProperties = moSettings.bShowAcrossTimeframes
                Case 108
                    GetProperties = False
                Case Else
                    GetProperties = 0
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Serialises the settings to bytes for storage after copying the live geometry into them;
    ''' returns Nothing when IsEmpty holds.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()
        Const sPROCEDURE As String = "GetSettings"
        Dim sSource As String

        sSource = String.Empty

        Try
            If IsEmpty Then
                GetSettings = Nothing
                Exit Function
            End If
            If Not (moDP Is Nothing) Then
                ' Offsets belong to the series they were drawn on, so dates are refreshed only
                ' when the provider's periodicity and compression match the stored ones; otherwise
                ' the dates saved earlier are kept. Prices and distance are copied in either case.
                If moDP.Periodicity = moSettings.nPeriod _
                     AndAlso moDP.Compression = moSettings.nCompression Then
                    moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX2 = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                End If
                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2
                moSettings.fDistance = mfDistance
            End If
            ' Stored as a byte and turned back into a Boolean by SetSettings.
            moSettings.nRealLine = CByte(mbRealLine)

            GetSettings = moSettings.WriteToBinary

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the tag held in the settings, the same value as property 107.
    ''' </summary>
    Public Overrides Function GetTag() As Object
        Dim sSource As String

        sSource = String.Empty

        Try
            GetTag = moSettings.lTag

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Binds the picture and data provider. For a line not yet placed it applies the picture's
    ''' default look and records the provider's periodicity, compression and exchange, so
    ''' GetSettings later sees a matching timeframe; for a loaded line it turns the stored dates
    ''' into offsets for this provider.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
        Const sPROCEDURE As String = "Initialize"
        Dim sSource As String

        sSource = String.Empty

        Dim vDefaultSettings As Object

        Try
            ' Both references are stored before the check, so a Nothing provider still replaces an
            ' earlier one.
            moDP = oDP
            moPCD = oPicture
            If moDP Is Nothing Then
                Exit Sub
            End If
            If Not mbRealLine Then
                ' Defaults come from the picture when it has some for this graph type; otherwise
                ' only the colour is set, from the palette's graph line entry.
                If moPCD.GetDefaultSettings(moSettings.GraphType, vDefaultSettings) Then
                    SetDefaultSettings(vDefaultSettings)
                Else
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
                End If

                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange

            Else
                ' Both dates must differ from the OLE Automation zero date; if either is unset the
                ' line counts as not placed, so the next MouseDown starts a new one.
                If moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfY1 = CSng(moSettings.fY1)
                    mfY2 = CSng(moSettings.fY2)
                    mfDistance = CSng(moSettings.fDistance)

                Else
                    mbRealLine = False
                End If

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Sub

    ''' <summary>
    ''' True only when a data provider is set, the object is not selected, and an endpoint offset is
    ''' 0 or below or both endpoints coincide; with no provider it is False. And binds tighter than
    ''' Or, so coinciding needs equal X and equal Y, e.g. X1=5, X2=5, Y1=10, Y2=12 is not empty.
    ''' </summary>
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Dim sSource As String

            sSource = String.Empty

            Try
                IsEmpty = Not (moDP Is Nothing) And Not (mbSelected) And _
                           (mfX1 <= 0 Or mfX2 <= 0 Or mfX1 = mfX2 And mfY1 = mfY2)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Always False: parallel lines never expire, whatever range or points are passed.
    ''' </summary>
    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, _
                                ByVal fX1 As Single, ByVal fY1 As Single, _
                                ByVal fX2 As Single, ByVal fY2 As Single) As Boolean
        Const sPROCEDURE As String = "IsOutdated"
        Dim sSource As String

        sSource = String.Empty

        Try
            IsOutdated = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Starts an interaction and returns True, selecting the object, when the point hits it. On a
    ''' left click it also records which part to drag and the starting geometry; for a line not yet
    ''' placed it drops both endpoints on the click, so the following drag moves the second one.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, _
                                ByVal fX As Single, ByVal fY As Single, _
                                ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                                ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Const sPROCEDURE As String = "MouseDown"

        Dim sSource As String
        Dim nSelect As enuSelect
        sSource = String.Empty

        Try
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            ' A drag still open from an earlier press is finished first, so its change is
            ' committed and its XOR image turned solid.
            If mbMouseIn Then
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            ' Hit-tested before mbRealLine is set below, so a first click yields enuSelectPoint2.
            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
            ' Bitwise test of the button mask; any nonzero result means the left button is
            ' included.
            If (nButton And enuMouseButtons.enuLeftButton) Then
                mfX1Orig = mfX1
                mfX2Orig = mfX2
                mfY1Orig = mfY1
                mfY2Orig = mfY2
                mfDistanceOrig = mfDistance
                mnSelect = nSelect
                ' Dragging starts only when something was hit.
                mbMouseIn = Not (mnSelect = enuSelect.enuSelectNone)
                ' Starting pointer position in user units; MouseMove measures its deltas from
                ' here.
                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)
                If Not mbRealLine Then
                    mbRealLine = True
                    mfX1 = mfX
                    mfX2 = mfX
                    mfY1 = mfY
                    mfY2 = mfY
                End If
            End If
            MouseDown = nSelect <> enuSelect.enuSelectNone
            ' Setting Selected draws the selection boxes when the state changes.
            Selected = nSelect <> enuSelect.enuSelectNone

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Drags the part chosen at MouseDown. Returns True while a drag is active and exits without
    ''' drawing otherwise.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Const sPROCEDURE As String = "MouseMove"
        Dim bMove As Boolean
        Dim fX_Curr, fY_Curr As Single
        Dim sSource As String

        sSource = String.Empty

        Try
            If Not mbMouseIn Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            MouseMove = True
            ' XOR erase of the current image before any value changes.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            ' Price snapping is requested only for endpoint drags, and only while the picture's
            ' PriceMagnet is on; distance and whole-object drags use the raw position.
            bMove = moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuSelectPoint2)
            moPCD.PointDevToUser(fX, fY, fX_Curr, fY_Curr, bMove, mlScale)
            Select Case mnSelect

                Case enuSelect.enuSelectPoint1
                    mfX1 = fX_Curr
                    mfY1 = fY_Curr
                Case enuSelect.enuSelectPoint2
                    mfX2 = fX_Curr
                    mfY2 = fY_Curr
                Case enuSelect.enuSelectDistance
                    ' Only vertical movement counts, e.g. last Y 100 and current Y 103 add 3 to
                    ' the distance; X movement is ignored.
                    mfDistance = mfDistance + (fY_Curr - mfY)
                Case enuSelect.enuSelectAll
                    ' Both endpoints move by the same delta, so slope and distance stay unchanged.
                    mfX1 = mfX1 + (fX_Curr - mfX)
                    mfY1 = mfY1 + (fY_Curr - mfY)
                    mfX2 = mfX2 + (fX_Curr - mfX)
                    mfY2 = mfY2 + (fY_Curr - mfY)
            End Select
            ' Remembered so the next move adds only its own delta.
            mfX = fX_Curr
            mfY = fY_Curr
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Ends a drag: erases the XOR image, snaps X to whole bars, paints with the copy pen and calls
    ''' GraphChange when any value differs from the MouseDown snapshot. Returns True only when a
    ''' drag was active.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Const sPROCEDURE As String = "MouseUp"
        Dim sSource As String

        sSource = String.Empty

        Try
            If Not mbMouseIn Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            ' Cleared before the second Draw, so that call paints with the copy pen instead of
            ' erasing.
            mbMouseIn = False
            ' Math.Round rounds half to even, so 12.5 gives 12 and 13.5 gives 14; Y values stay
            ' unrounded.
            mfX1 = CSng(Round(mfX1))
            mfX2 = CSng(Round(mfX2))

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            ' Reset only after the redraw, so DrawSelection in that redraw still places boxes for
            ' the drag's mode.
            mnSelect = enuSelect.enuSelectNone
            ' Compared after rounding, e.g. X1 dragged from 3 to 3.4 and rounded back to 3, with
            ' nothing else changed, raises no change.
            If mfX1Orig <> mfX1 Or mfX2Orig <> mfX2 Or mfY1Orig <> mfY1 Or mfY2Orig <> mfY2 _
                Or mfDistanceOrig <> mfDistance Then
                moPCD.GraphChange(Me)
            End If
            MouseUp = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Class name followed by the provider's symbol, or the bare prefix when no provider is set.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Const sPROCEDURE As String = "Name"

            Dim sSource As String
            Dim sName As String


            sSource = String.Empty

            Try
                sName = "CDrawParallelLines: "
                If Not (moDP Is Nothing) Then
                    sName = sName & moDP.Symbol
                End If
                Name = sName

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Selection flag; the setter draws the selection boxes only when the value actually changes,
    ''' and it has no exception handler of its own.
    ''' </summary>
    Public Overrides Property Selected() As Boolean
        Get
            Const sPROCEDURE As String = "Selected"

            Dim sSource As String

            sSource = String.Empty

            Try
                Selected = mbSelected

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)

            Dim bChanged As Boolean

            Const sPROCEDURE As String = "Selected"

            bChanged = Not (mbSelected = Value)
            mbSelected = Value
            If bChanged Then
                DrawSelection()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Counterpart of GetProperties for the same ids. Dates for 103 and 104 become offsets only
    ''' when a provider is set and are otherwise ignored; enuSymbol, enuAutoAdjust, 108 and unknown
    ''' ids change nothing. Only the across-timeframes flag asks the picture to refresh through
    ''' GraphChange.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal Value As Object)
        Const sPROCEDURE As String = "SetProperties"
        Dim bNeedsRefresh As Boolean
        Dim sSource As String

        sSource = String.Empty

        Try
            Select Case nPropId
                Case 100
                    moSettings.lLineStyle = CInt(Value)
                Case 101
                    moSettings.lLineWidth = CInt(Value)
                Case 102
                    moSettings.lColor = CInt(Value)
                Case 103
                    If Not (moDP Is Nothing) Then
                        mfX1 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    End If
                Case 104
                    If Not (moDP Is Nothing) Then
                        mfX2 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    End If
                Case 105
                    mfY1 = CSng(Value)
                Case 106
                    mfY2 = CSng(Value)
                Case 107
                    moSettings.lTag = CInt(Value)
                Case enuSettings.enuGraphType
                    moSettings.GraphType = CType(Value, enuGraphType)
                Case enuSettings.enuChartZone
                    moSettings.nChartZone = CType(Value, enuPCDChartZone)
                Case enuSettings.enuPeriod
                    moSettings.nPeriod = CType(Value, enuPeriodicity)
                Case enuSettings.enuCompression
                    moSettings.nCompression = CShort(Value)
                Case enuSettings.enuTPExchange
                    moSettings.sTPExchange = CStr(Value)
                Case enuSettings.enuAcrossTimeframes
                    moSettings.bShowAcrossTimeframes = CBool(Value)
                    bNeedsRefresh = True
                Case enuSettings.enuSymbol

                Case enuSettings.enuAutoAdjust

            End Select
            If (bNeedsRefresh) And (moPCD IsNot Nothing) Then moPCD.GraphChange(Me)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Sub

    ''' <summary>
    ''' Loads settings from bytes and, when the line was placed, a provider is bound and both dates
    ''' are set, rebuilds offsets, prices and distance. If no provider is bound yet, Initialize does
    ''' the same conversion once one arrives.
    ''' </summary>
    Public Overrides Sub SetSettings(ByVal oValue() As Byte)
        Const sPROCEDURE As String = "SetSettings"
        Dim sSource As String

        sSource = String.Empty

        Try
            moSettings.LoadFromBinary(oValue)
            ' Numeric flag to Boolean: any nonzero value counts as placed.
            mbRealLine = moSettings.nRealLine

            If mbRealLine And Not (moDP Is Nothing) And moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfY1 = CSng(moSettings.fY1)
                mfY2 = CSng(moSettings.fY2)
                mfDistance = CSng(moSettings.fDistance)

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the tag as an Integer; a value CInt cannot convert throws, and is handled here only
    ''' if FilterNativeException accepts it.
    ''' </summary>
    Public Overrides Sub SetTag(ByVal oValue As Object)
        Const sPROCEDURE As String = "SetTag"
        Dim sSource As String

        sSource = String.Empty

        Try
            moSettings.lTag = CInt(oValue)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Sub

    ''' <summary>
    ''' Always reports the parallel-lines graph type.
    ''' </summary>
    Public Overrides ReadOnly Property Type() As enuGraphType
        Get
            Const sPROCEDURE As String = "Type"
            Dim sSource As String

            sSource = String.Empty

            Try
                Type = enuGraphType.enuGraphTypeParallelLines

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Reports whether a point hits either line. Boxes are off, so endpoints count only as part of
    ''' the base line; the enuSelect result is False only for enuSelectNone. While no line is placed
    ''' DoSelection returns enuSelectPoint2, so this returns True for any point.
    ''' </summary>
    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
        Const sPROCEDURE As String = "Delete"
        Dim sSource As String
        Dim bDelete As Boolean
        sSource = String.Empty

        Try
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            bDelete = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)
            Delete = bDelete

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Shows the trend line settings dialog modally with a localized title and returns whether it
    ''' changed the settings; the dialog is disposed afterwards.
    ''' </summary>
    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean
        Const sPROCEDURE As String = "DoSettings"

        Dim frmSet As frmTrendLineSet
        Dim sSource As String

        sSource = String.Empty

        Try
            frmSet = New frmTrendLineSet
            frmSet.Initialize(Me, moPCD)
            frmSet.Text = TL("Parallel Lines Settings")
            frmSet.ShowDialog()
            DoSettings = frmSet.SettingsChanged
            frmSet.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try

    End Function

    ''' <summary>
    ''' Draws small highlight boxes at both endpoints, on the base line normally or on the offset
    ''' line during a distance drag. It works in device units at screen scale and restores the
    ''' picture's style, width and draw mode, but leaves DrawScale at screen and ForeColor set. A
    ''' picture must be bound.
    ''' </summary>
    Private Sub DrawSelection()
        Const sPROCEDURE As String = "DrawSelection"


        Dim fX1_PCD, fY1_PCD, fX2_PCD, fY2_PCD As Single
        Dim nDrawMode As enuPCDDrawMode
        Dim nLineStyle As enuLineStyle
        Dim nLineWidth As Short
        Dim fDistance As Single

        fX1_PCD = moPCD.XUserToDev(mfX1, mlScale)
        fY1_PCD = moPCD.YUserToDev(mfY1, mlScale)
        fX2_PCD = moPCD.XUserToDev(mfX2, mlScale)
        fY2_PCD = moPCD.YUserToDev(mfY2, mlScale)
        ' Offset in device units: subtracting the device position of 0 removes the axis origin,
        ' e.g. if 0 maps to 400 and the distance maps to 350, the offset is -50.
        fDistance = moPCD.YUserToDev(mfDistance, mlScale) - moPCD.YUserToDev(0, mlScale)

        nDrawMode = moPCD.DrawMode
        nLineStyle = moPCD.LineStyle
        nLineWidth = moPCD.LineWidth

        ' Same XOR rule as Draw, so boxes drawn during a drag are erased by the next paired call.
        moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)
        moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
        moPCD.LineWidth = 1
        moPCD.ForeColor = moSettings.lColor
        moPCD.DrawScale = enuScales.enuScaleScreen

        If mnSelect = enuSelect.enuSelectDistance Then
            ' Each box reaches 3 device units to either side of its point in X and Y, in a colour
            ' derived from the background.
            moPCD.Line(enuLineFlags.B, fX1_PCD - 3, fY1_PCD + fDistance - 3, fX1_PCD + 3, fY1_PCD + fDistance + 3, enuScales.enuScaleScreen, HighLightColor(moPCD.BackColor))
            moPCD.Line(enuLineFlags.B, fX2_PCD - 3, fY2_PCD + fDistance - 3, fX2_PCD + 3, fY2_PCD + fDistance + 3, enuScales.enuScaleScreen, HighLightColor(moPCD.BackColor))
        Else
            moPCD.Line(enuLineFlags.B, fX1_PCD - 3, fY1_PCD - 3, fX1_PCD + 3, fY1_PCD + 3, enuScales.enuScaleScreen, HighLightColor(moPCD.BackColor))
            moPCD.Line(enuLineFlags.B, fX2_PCD - 3, fY2_PCD - 3, fX2_PCD + 3, fY2_PCD + 3, enuScales.enuScaleScreen, HighLightColor(moPCD.BackColor))
        End If

        moPCD.LineStyle = nLineStyle
        moPCD.LineWidth = nLineWidth
        moPCD.DrawMode = nDrawMode

    End Sub

    ''' <summary>
    ''' Copies only colour, style, width and the across-timeframes flag from a default settings
    ''' blob; geometry, timeframe and tag keep their current values.
    ''' </summary>
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)
        Dim oDefaultSettings As New CDrawSettingsParallelLines

        oDefaultSettings.LoadFromBinary(abySettings)
        With moSettings
            .lColor = oDefaultSettings.lColor
            .lLineStyle = oDefaultSettings.lLineStyle
            .lLineWidth = oDefaultSettings.lLineWidth
            .bShowAcrossTimeframes = oDefaultSettings.bShowAcrossTimeframes
        End With


    End Sub

    ''' <summary>
    ''' Hit test in device units, returning enuSelectNone outside the chart rectangle given by
    ''' origin and size. Otherwise, in this order: enuSelectPoint1 or enuSelectPoint2 for a point
    ''' within 3 units of an endpoint on both axes (only when bBoxes is set), enuSelectDistance
    ''' within 4 of the offset line, enuSelectAll within 4 of the base line. Before the line is
    ''' placed every point gives enuSelectPoint2.
    ''' </summary>
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, _
                                 ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect
        Dim fX1_PCD, fY1_PCD, fX2_PCD, fY2_PCD As Single
        Dim fX1, fY1, fX2, fY2 As Single
        Dim fDistance As Single

        DoSelection = enuSelect.enuSelectNone
        If Not mbRealLine Then
            DoSelection = enuSelect.enuSelectPoint2
        Else
            fX1_PCD = moPCD.XUserToDev(mfX1, mlScale)
            fY1_PCD = moPCD.YUserToDev(mfY1, mlScale)
            fX2_PCD = moPCD.XUserToDev(mfX2, mlScale)
            fY2_PCD = moPCD.YUserToDev(mfY2, mlScale)
            fDistance = moPCD.YUserToDev(mfDistance, mlScale) - moPCD.YUserToDev(0, mlScale)
            fX1 = fOri_X
            fY1 = fOri_Y
            fX2 = fOri_X + fWidth
            fY2 = fOri_Y + fHeight
            ' Min and Max let a negative width or height still work; e.g. origin (10,20) with size
            ' 300 by 200 accepts X from 10 to 310 and Y from 20 to 220.
            If x >= Min(fX1, fX2) And x <= Max(fX1, fX2) And y >= Min(fY1, fY2) And y <= Max(fY1, fY2) Then
                ' Point1 wins where both boxes overlap; e.g. an endpoint at (200,150) and a click
                ' at (202,148) differ by 2 on each axis and select it.
                If bBoxes And Abs(x - fX1_PCD) <= 3 And Abs(y - fY1_PCD) <= 3 Then
                    DoSelection = enuSelect.enuSelectPoint1
                ElseIf bBoxes And Abs(x - fX2_PCD) <= 3 And Abs(y - fY2_PCD) <= 3 Then
                    DoSelection = enuSelect.enuSelectPoint2
                Else
                    ' The offset line is tested before the base line, so where they overlap
                    ' (distance near 0) a drag changes the distance instead of moving the object.
                    If PointOnSegment(x, y, fX1_PCD, fY1_PCD + fDistance, fX2_PCD, fY2_PCD + fDistance, 4) Then
                        DoSelection = enuSelect.enuSelectDistance
                    Else
                        If PointOnSegment(x, y, fX1_PCD, fY1_PCD, fX2_PCD, fY2_PCD, 4) Then
                            DoSelection = enuSelect.enuSelectAll
                        End If

                    End If
                End If
            End If
        End If


    End Function

    ''' <summary>
    ''' Every instance starts with fresh settings, which the other members read without checking for
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        moSettings = New CDrawSettingsParallelLines
    End Sub

End Class
