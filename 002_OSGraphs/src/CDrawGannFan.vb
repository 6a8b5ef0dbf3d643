' Draws and edits a Gann fan on a chart picture: nine lines start at point 1 and end at the X of
' point 2, each rising by a fixed fraction of the vertical distance between the two points. The
' mouse handlers hit-test with DoSelection. MouseMove then erases and repaints the fan through
' Draw with an XOR pen while a handle or the whole fan is dragged, and MouseUp repaints it with a
' copy pen and reports any change to the picture. While a data source is attached the endpoints
' live in mfX1, mfY1, mfX2 and mfY2 as user coordinates, and moSettings holds them as dates and
' prices for GetSettings, SetSettings, Initialize and IsOutdated. CalculateGannFanLines fills
' mafY, which both Draw and DoSelection read, so hit-testing follows the fan as it was last drawn.
Imports System.Runtime.InteropServices
Imports EldeLin.enuPeriodicity
Imports EldeLin.enuPCDDrawMode
Imports EldeLin.enuKeyMasks
Imports EldeLin.enuPCDChartZone

Imports EldeLin
Imports OSUtility

''' <summary>
''' Exposes the class to COM; the two GUIDs are the class and interface identities that COM clients
''' bind to, so they must stay fixed once clients are registered.
''' </summary>
<ComClass("DBAB6739-C9BF-49FE-816B-164DB691B277", "90E6A207-CB52-4F5C-9DB8-1BAD1D78B02F")> _
Public Class CDrawGannFan
    Inherits CGraphBase
#Region "Member variables"
    ''' <summary>
    ''' Picture that renders the fan and converts between device pixels and user coordinates; set by
    ''' Initialize. Draw, the mouse handlers and Delete return early while it or moDP is Nothing.
    ''' </summary>
    Private moPCD As IOTPicture

    'Sserial
    Private mnSelect As enuSelect
    ''' <summary>
    ''' Selection state kept by the Selected property; when True, Draw adds the endpoint boxes and
    ''' the angle label on the 1x1 line, and IsEmpty reports False.
    ''' </summary>
    Private mbSelected As Boolean
    ''' <summary>
    ''' True once the fan has been placed, either by the first left MouseDown or by SetSettings from
    ''' the stored flag. While False, DoSelection answers enuSelectPoint2 for any point, so the
    ''' first click starts a fan and the drag that follows stretches point 2.
    ''' </summary>
    Private mbRealLine As Boolean
    ''' <summary>
    ''' Set by MouseDown when the left button hits the fan and cleared by MouseUp; while True, Draw
    ''' and DrawSelection use the XOR pen, so a second identical draw erases the first, which
    ''' MouseMove and MouseUp depend on.
    ''' </summary>
    Private mbMouseIn As Boolean             'Is mouse inside gann fan.
    ''' <summary>
    ''' Which part a hit or drag concerns: nothing, one of the two end handles, or the whole fan (a
    ''' hit on any fan line); mnSelect holds the value for the drag in progress.
    ''' </summary>
    Private Enum enuSelect
        enuSelectNone
        enuSelectPoint1
        enuSelectPoint2
        enuSelectAll
    End Enum
    ''' <summary>
    ''' Persisted appearance, timeframe, tag and coordinate settings; its coordinates are dates and
    ''' prices, while the mf fields hold the live user coordinates.
    ''' </summary>
    Private moSettings As CDrawSettingsGannFan
    ''' <summary>
    ''' Live endpoints in user coordinates: X as produced by ConvertDateToTBO and rounded to whole
    ''' values on MouseUp, Y as a price. Point 1 is the origin of every fan line, and point 2 sets
    ''' the run and the rise of the 1x1 line.
    ''' </summary>
    Private mfX1, mfX2, mfY1, mfY2 As Single
    ''' <summary>
    ''' Fractions of the rise from point 1 to point 2, one per fan line, filled in New.
    ''' </summary>
    Private mafSlopes() As Single
    ''' <summary>
    ''' End Y of each fan line at mfLastX, computed by CalculateGannFanLines; index i matches
    ''' mafSlopes(i).
    ''' </summary>
    Private mafY() As Single
    ''' <summary>
    ''' X at which all fan lines end; equals mfX2 after CalculateGannFanLines.
    ''' </summary>
    Private mfLastX As Single

    'MoveSelection
    Private mfX1Orig, mfX2Orig, mfY1Orig, mfY2Orig As Single
    ''' <summary>
    ''' Drag anchor in user coordinates, the last pointer position, from which MouseMove measures
    ''' how far to shift the whole fan; the Orig fields above keep the endpoints as they were at
    ''' MouseDown so MouseUp can tell whether the drag changed anything.
    ''' </summary>
    Private mfX, mfY As Single
    ''' <summary>
    ''' Panel origin and size last passed to Draw or MouseDown; MouseMove and MouseUp redraw with
    ''' these values rather than with their own arguments.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single
#End Region

#Region "IOTGraph implementation"
    '+***************************************************************************
    'Summary.: Draws gann fan.
    '-***************************************************************************
    Public Overrides Sub Draw( _
            ByVal fOri_X As Single, ByVal fOri_Y As Single, _
            ByVal fWidth As Single, ByVal fHeight As Single, _
            ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        'Input.& Output.: -
        'Calling.Subs..: DrawSelection, CalculateGannFanLines, DrawLabel
        'Created.: 02.10.04
        '***************************************************************************
        Dim sSource As String = String.Empty

        Try
            ' Without a picture or a data source, or with no records loaded, nothing is drawn, not
            ' even the selection boxes.
            If moPCD Is Nothing Or moDP Is Nothing Then Return
            If moDP.NumRec = 0 Then Return
            'Initialize
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight
            ' The boxes are drawn before the early exit below, so a selected fan whose two points
            ' coincide still shows its handles.
            If mbSelected Then
                Call Me.DrawSelection()
            End If

            'Draw gann fans
            If mfX1 = mfX2 And mfY1 = mfY2 Then
                'Line is not set yet
                Exit Sub
            End If
            ' Only the draw mode is saved and put back at the end, and DrawScale is reset to 0;
            ' the color, style and width set here stay on the picture afterwards.
            Dim oOldDrawMode As enuPCDDrawMode = moPCD.DrawMode
            Dim oLineStyle As enuLineStyle = CType(moSettings.lLineStyle, enuLineStyle)
            ' XOR during a drag, so drawing the same fan twice restores the pixels underneath;
            ' copy pen otherwise, so the fan stays on the picture.
            moPCD.DrawMode = IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)
            ' With DrawScale set to mlScale the fan lines below are passed in user coordinates;
            ' the reset to 0 at the end matches DrawSelection and DrawLabel, which draw in device
            ' coordinates.
            moPCD.DrawScale = mlScale
            moPCD.ForeColor = moSettings.lColor
            moPCD.LineStyle = oLineStyle
            moPCD.LineWidth = CType(moSettings.lLineWidth, Short)
            ' Recomputes mafY and mfLastX from the current endpoints; DoSelection later reads the
            ' same values for hit-testing.
            Call Me.CalculateGannFanLines()
            Dim i As Integer
            Dim dAng As Single
            Dim dH, dV As Single
            ' One line per slope, each starting at point 1 and ending at mfLastX.
            For i = 0 To mafY.Length - 1
                ' Index 4 is the 1x1 line through point 2; it gets its own color and, when the fan
                ' is selected, the angle label.
                If i = 4 Then
                    ' Horizontal and vertical lengths are measured in device pixels, so the angle
                    ' is the one seen on screen rather than in price and bar units. For example,
                    ' 200 pixels across and 100 pixels up give Atan(0.5) = 26.57 degrees, which
                    ' CInt turns into 27.
                    dV = Math.Abs(moPCD.XUserToDev(mfLastX, mlScale) - moPCD.XUserToDev(mfX1, mlScale))
                    dH = Math.Abs(moPCD.YUserToDev(mafY(i), mlScale) - moPCD.YUserToDev(mfY1, mlScale))
                    dAng = CInt(Math.Atan(dH / dV) * 180 / Math.PI)
                    ' Drawn with the fixed color value 255 instead of the settings color, which
                    ' sets it apart from the other eight lines.
                    moPCD.Line(0, _
                               mfX1, _
                               mfY1, _
                               mfLastX, _
                               mafY(i), _
                               0, 255)
                    ' The label is anchored at the end of the 1x1 line; DrawLabel shifts it two
                    ' pixels from there.
                    If mbSelected Then Call DrawLabel(CStr(dAng) & "", mfLastX, mafY(i))
                Else
                    ' The other eight lines use the color from the settings.
                    moPCD.Line(0, _
                               mfX1, _
                               mfY1, _
                               mfLastX, _
                               mafY(i), _
                               0, moSettings.lColor)
                End If
            Next
            ' DrawScale goes back to 0 and the saved draw mode is restored, so later
            ' device-coordinate drawing on the picture is not scaled.
            moPCD.DrawScale = 0
            moPCD.DrawMode = oOldDrawMode

        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            ' Only exceptions for which FilterNativeException returns True reach this handler;
            ' they are logged with the stack trace and the text in sSource, and other exceptions
            ' propagate to the caller.
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    '+***************************************************************************
    'Summary.: Gets graph specific properties.
    '-***************************************************************************
    Public Overrides Function GetProperties( _
            ByVal nPropId As Short _
            ) As Object
        'Input.& Output.: -
        'Created.: 07.02.04
        'Note....: nPropId.Language spec.dependent
        '***************************************************************************
        Dim sSource As String = String.Empty
        Try
            ' Returns the setting matching nPropId; X values are handed out as dates converted
            ' from the live user coordinates, and Y values as the live prices.
            Select Case nPropId
                    '100 - 999 Graph specific.values
                Case enuGraphSettings.enuLineStyle : Return moSettings.lLineStyle
                Case enuGraphSettings.enuLineWidth : Return moSettings.lLineWidth
                Case enuGraphSettings.enuColor : Return moSettings.lColor
                Case enuGraphSettings.enuX1
                    If Not moDP Is Nothing Then
                        Return ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        ' Without a data source the X position cannot be converted, so the current
                        ' time is returned instead; enuX2 behaves the same way.
                        Return Now()
                    End If
                Case enuGraphSettings.enuX2
                    If Not moDP Is Nothing Then
                        Return ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        Return Now()
                    End If
                Case enuGraphSettings.enuY1 : Return mfY1
                Case enuGraphSettings.enuY2 : Return mfY2
                Case enuGraphSettings.enuTag : Return moSettings.lTag
                Case enuGraphSettings.enuGraphType : Return moSettings.GraphType

                    '-1000 - -10000 Generic values
                Case modGraphMain.enuGraphPropIds.enuChartZone : Return CType(moSettings.nChartZone, Object)
                Case modGraphMain.enuGraphPropIds.enuPeriodicity : Return CType(moSettings.nPeriod, Object)
                Case modGraphMain.enuGraphPropIds.enuCompression : Return CType(moSettings.nCompression, Object)
                Case modGraphMain.enuGraphPropIds.enuTPExchange : Return CType(moSettings.sTPExchange, Object)
                Case modGraphMain.enuGraphPropIds.enuShowAcrossTimeframes : Return CType(moSettings.bShowAcrossTimeframes, Object)

                    'Format: enuGraphPropIds.enuXXXXXXXX: return value here
                    'Operators
                Case enuGraphSettings.enuIsEmpty : Return False
                ' Unknown ids give 0; if an exception is logged, the function returns Nothing.
                Case Else : Return 0
            End Select
        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    '+***************************************************************************
    'Summary.: Returns byte array containing graph settings.
    '          Settings doesn't contain price/time coordinates.
    '-***************************************************************************
    Public Overrides Function GetSettings() As Byte()
        'Input.& Output.: -
        'Created.: 07.02.04
        '***************************************************************************
        Dim sSource As String = String.Empty

        Try
            ' A fan that IsEmpty reports as unplaced or degenerate is not saved: the caller gets
            ' Nothing instead of a byte array.
            If Me.IsEmpty Then
                'Not set yet
                GetSettings = Nothing
                Exit Function
            End If
            If Not moDP Is Nothing Then
                ' Dates are refreshed from the live X values only when the data source still has
                ' the fan's own periodicity and compression; otherwise the dates stored earlier
                ' are written unchanged.
                If moDP.Periodicity = CType(moSettings.nPeriod, enuPeriodicity) And _
                moDP.Compression = moSettings.nCompression Then
                    moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX2 = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                End If
                ' Y is copied whenever a data source is attached, even when the dates were not
                ' refreshed.
                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2
            End If
            ' Stores whether the fan was placed; SetSettings reads it back through CBool, where
            ' any nonzero byte means placed.
            moSettings.nRealLine = CByte(mbRealLine)
            GetSettings = moSettings.WriteToBinary()

        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            Exit Function
        End Try
    End Function
    '+***************************************************************************
    'Summary.: Gets tag of graph.
    '-***************************************************************************
    Public Overrides Function GetTag() As Object
        'Input.& Output.: -
        'Created.: 07.02.04
        '***************************************************************************
        Dim sSource As String = String.Empty

        Try
            GetTag = moSettings.lTag
        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            Exit Function
        End Try
    End Function
    '+***************************************************************************
    'Summary.: Connects graph with Picture control.
    '-***************************************************************************
    Public Overrides Sub Initialize( _
            ByVal oPicture As IOTPicture, _
            ByVal oGraphManager As IOTGraphManager, _
            ByVal oDP As COTDPBase)
        'Input.& Output.: -
        'Created.: 12.10.03
        '***************************************************************************
        Dim sSource As String = String.Empty
        Dim abySettings As Object

        Try
            ' Both references are stored even when oDP is Nothing; everything after the check
            ' needs a data source and is skipped then.
            moDP = oDP
            moPCD = oPicture
            If moDP Is Nothing Then Exit Sub
            ' A fan not yet placed takes the default appearance and adopts the data source's
            ' periodicity, compression and exchange as its own.
            If Not mbRealLine Then
                ' When GetDefaultSettings returns True, abySettings holds the defaults for this
                ' graph type, and SetDefaultSettings copies only color, style, width and the
                ' across-timeframes flag from them.
                If moPCD.GetDefaultSettings(moSettings.GraphType, abySettings) Then
                    Call SetDefaultSettings(CType(abySettings, Byte()))
                Else
                    'Default settings not found
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
                End If
                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
            Else
                'Graph is created from file
                If moSettings.dX1 <> Nothing And _
                moSettings.dX2 <> Nothing Then
                    ' Dates loaded by SetSettings become user X positions here, which covers
                    ' SetSettings running before a data source was attached; if either date is
                    ' unset (the default Date), mbRealLine goes back to False instead, so the next
                    ' MouseDown starts a new fan.
                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfY1 = moSettings.fY1
                    mfY2 = moSettings.fY2
                Else
                    'Do not draw   
                    mbRealLine = False
                End If
            End If

        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    '+***************************************************************************
    'Summary.: Gets IsEmpty property.
    '-***************************************************************************
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        'Input.& Output.: -
        'Created.: 12.10.03
        '***************************************************************************
        Get
            Dim sSource As String = String.Empty

            Try
                ' True only with a data source attached, the fan not selected, and either an X at
                ' or below 0 or both points equal; a fan whose points were never set (all zero)
                ' reports empty once a data source is attached, and without a data source the
                ' result is always False.
                Return Not moDP Is Nothing And _
                    Not mbSelected And _
                        (mfX1 <= 0 Or mfX2 <= 0 Or (mfX1 = mfX2 And mfY1 = mfY2))
            Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
                vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property
    '+***************************************************************************
    'Summary.: Verifies if graph is outdated and if it should be deleted.
    'Outdated graph: - contains reference to DP, which is not used by repository
    '                   or chart panels.
    '                - contains reference to unloaded history
    'Called from main message loop when garbage collection is processed.
    '-***************************************************************************
    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, _
                                         ByVal dMinX As Date, _
                                         ByVal dMaxX As Date, _
                                         ByVal fX1 As Single, _
                                         ByVal fY1 As Single, _
                                         ByVal fX2 As Single, _
                                         ByVal fY2 As Single) _
                                         As Boolean
        'Input.& Output.: -
        'Created.: 19.12.03
        '***************************************************************************

        Dim sSource As String = String.Empty

        Try
            Dim bCont1, bCont2 As Boolean
            Dim oPt1, oPt2 As TypePoint
            Dim oPt3, oPt4 As TypePoint
            Dim oPt5, oPt6 As TypePoint
            Dim dTemp As Date

            ' Accepts the date range in either order.
            If dMinX > dMaxX Then
                dTemp = dMinX
                dMinX = dMaxX
                dMaxX = dTemp
            End If

            'Set intersection rectangle
            oPt3.dX = Math.Min(fX1, fX2)
            ' oPt3 and oPt4 become the low and high corners of the rectangle spanned by fX1 to fX2
            ' and fY1 to fY2, whichever order the caller passes them in.
            oPt3.dY = Math.Min(fY1, fY2)
            oPt4.dX = Math.Max(fX1, fX2)
            oPt4.dY = Math.Max(fY1, fY2)

            With moSettings

                'Validate dates
                If .dX1 < dMinX Or .dX1 > dMaxX Or _
                    .dX2 < dMinX Or .dX2 > dMaxX Then
                    ' Either stored date outside the date range marks the fan outdated; the stored
                    ' dates are compared here, not the live mfX values.
                    Return True
                End If
                'Validate compression
                If .nCompression <= 0 Then
                    ' A compression of 0 or less marks the fan outdated before any conversion
                    ' below uses it.
                    Return True
                End If
                'Validate graph visibility
                If .bShowAcrossTimeframes Then
                    ' With bShowAcrossTimeframes the stored dates are mapped into the data
                    ' source's own timeframe; otherwise they are mapped with the fan's saved
                    ' periodicity and compression.
                    oPt1.dX = oDP.ConvertDateToTBO(.dX1, oDP.Periodicity, oDP.Compression)
                    oPt1.dY = .fY1
                    oPt2.dX = oDP.ConvertDateToTBO(.dX2, oDP.Periodicity, oDP.Compression)
                    oPt2.dY = .fY2
                Else
                    oPt1.dX = oDP.ConvertDateToTBO(.dX1, CType(.nPeriod, enuPeriodicity), .nCompression)
                    oPt1.dY = .fY1
                    oPt2.dX = oDP.ConvertDateToTBO(.dX2, CType(.nPeriod, enuPeriodicity), .nCompression)
                    oPt2.dY = .fY2
                End If

                ' PointInRect gets True as its last argument; if either endpoint lies in the
                ' rectangle, the fan is kept.
                bCont1 = PointInRect(oPt1, oPt3, oPt4, True)
                bCont2 = PointInRect(oPt2, oPt3, oPt4, True)
                If bCont1 Or bCont2 Then
                    Return False
                End If

                ' This branch is reached only when neither endpoint is in the rectangle, so the
                ' inner test always passes: a graph typed as a segment is then kept only when its
                ' saved timeframe differs from the data source's.
                If moSettings.GraphType = enuGraphType.enuGraphTypeSegment Then
                    If (Not bCont1 Or Not bCont2) Then
                        If moSettings.nPeriod <> oDP.Periodicity Or _
                            Not moSettings.nCompression = oDP.Compression Then
                            Return False
                        Else
                            Return True
                        End If
                    End If
                End If

            End With
            ' When the segment between the endpoints does not cross the rectangle, the same
            ' timeframe rule decides: the fan is kept if the timeframe differs and outdated if it
            ' matches.
            If Not OSUtility.modGraphUtils.IntersectLineRect(oPt1, oPt2, oPt3, oPt4, oPt5, oPt6) Then
                If moSettings.nPeriod <> oDP.Periodicity Or _
                    Not moSettings.nCompression = oDP.Compression Then
                    Return False
                Else
                    Return True
                End If
            End If

            ' Otherwise the stored endpoints are replaced by the points IntersectLineRect wrote
            ' into oPt5 and oPt6. A call that returns False can therefore still change the dates
            ' and prices in moSettings, while mfX1 to mfY2 stay as they are.
            With moSettings
                If .bShowAcrossTimeframes Then
                    ' CInt rounds X to whole positions before converting back to dates, with
                    ' halves going to the even number: 41.5 and 42.5 both become 42.
                    .dX1 = oDP.ConvertTBOToDate(CInt(oPt5.dX), oDP.Periodicity, oDP.Compression)
                    .dX2 = oDP.ConvertTBOToDate(CInt(oPt6.dX), oDP.Periodicity, oDP.Compression)
                Else
                    .dX1 = oDP.ConvertTBOToDate(CInt(oPt5.dX), .nPeriod, .nCompression)
                    .dX2 = oDP.ConvertTBOToDate(CInt(oPt6.dX), .nPeriod, .nCompression)
                End If
                .fY1 = CSng(oPt5.dY)
                .fY2 = CSng(oPt6.dY)
            End With

            Return False
        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            ' If an exception is logged, the function returns False, so the fan is kept.
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    '+***************************************************************************
    'Summary.: Handles MouseDown event.
    '-***************************************************************************
    Public Overrides Function MouseDown( _
            ByVal nButton As enuMouseButtons, _
            ByVal nShift As enuKeyMasks, _
            ByVal fX As Single, _
            ByVal fY As Single, _
            ByVal fOri_X As Single, _
            ByVal fOri_Y As Single, _
            ByVal fWidth As Single, _
            ByVal fHeight As Single _
            ) As Boolean
        'Input.& Output.: -
        'Created.: 13.10.03
        'Notes...:
        '   Properties are changed only in GraphChange.handler
        'Parameters.:
        '   Name.........: nButtom
        '   Dependencies.: -
        '   Note.........: -
        '***************************************************************************
        Dim sSource As String = String.Empty

        Try
            'Save new picture offset
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            ' The panel geometry above is stored even when this returns early, and MouseMove and
            ' MouseUp redraw with it.
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            'Perform previous mouse up if exists
            If mbMouseIn Then
                ' A drag left open without a MouseUp is finished first, so its XOR image is
                ' replaced by a final copy-pen drawing and any change is reported before a new
                ' drag begins.
                Call Me.MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, _
                fWidth, fHeight)
                mbMouseIn = False
            End If

            Dim enuSelect As enuSelect
            ' Hit test with the handles included; for a fan not yet placed the answer is always
            ' enuSelectPoint2.
            enuSelect = Me.DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
            ' The button flags are tested as a bitmask; only the left button starts a drag, while
            ' other buttons just report the hit and set Selected.
            If (nButton And enuMouseButtons.enuLeftButton) Then
                'Keep previous position of graph
                mfX1Orig = mfX1
                ' Endpoints as they were before the drag; MouseUp compares against them to decide
                ' whether to call GraphChange.
                mfX2Orig = mfX2
                mfY1Orig = mfY1
                mfY2Orig = mfY2

                mnSelect = enuSelect
                ' A drag is armed only when something was hit.
                mbMouseIn = Not mnSelect = enuSelect.enuSelectNone
                ' The pointer position in user coordinates becomes the anchor that MouseMove
                ' measures from.
                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)
                ' The first click on a fan not yet placed collapses both points onto the pointer.
                ' Because DoSelection returned enuSelectPoint2, the drag that follows pulls point
                ' 2 away and draws the fan out from the click, and Draw skips the fan until the
                ' two points differ.
                If Not mbRealLine Then
                    mbRealLine = True
                    mfX1 = mfX
                    mfX2 = mfX
                    mfY1 = mfY
                    mfY2 = mfY
                End If
            End If

            ' The result and Selected both follow the hit; setting Selected redraws the handles
            ' only when the state actually changes.
            MouseDown = Not enuSelect = enuSelect.enuSelectNone
            Me.Selected = Not enuSelect = enuSelect.enuSelectNone

        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try        
    End Function
    '+***************************************************************************
    'Summary.: Handles MouseMove event.
    '-***************************************************************************
    Public Overrides Function MouseMove( _
            ByVal nButton As enuMouseButtons, _
            ByVal nShift As enuKeyMasks, _
            ByVal fX As Single, _
            ByVal fY As Single, _
            ByVal fOri_X As Single, _
            ByVal fOri_Y As Single, _
            ByVal fWidth As Single, _
            ByVal fHeight As Single _
            ) As Boolean
        'Input.& Output.: -
        'Created.: 13.10.03
        'Modif...: 09.12.03, PS#74 - chart magnet support added
        'Parameters.:
        '   Name.........: nButtom
        '   Dependencies.: -
        '   Note.........: -
        '***************************************************************************
        Dim fXTemp, fYTemp As Single
        Dim sSource As String = String.Empty

        Try
            ' Acts only during a drag started by MouseDown; otherwise the function returns False.
            If Not mbMouseIn Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            MouseMove = True
            ' The first Draw, still in XOR mode, erases the fan as it is now; the second Draw
            ' below paints it at the new position.
            Call Me.Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            ' Snapping through the picture's PriceMagnet is requested only while one endpoint is
            ' dragged; moving the whole fan shifts both points by the raw pointer movement, so its
            ' shape is kept.
            Dim bMagnet As Boolean = moPCD.PriceMagnet And _
            (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuSelectPoint2)
            ' Converts the pointer from device to user coordinates into fXTemp and fYTemp.
            moPCD.PointDevToUser(fX, fY, fXTemp, fYTemp, bMagnet, mlScale)

            Select Case mnSelect
                Case enuSelect.enuSelectPoint1
                    mfX1 = fXTemp
                    mfY1 = fYTemp
                Case enuSelect.enuSelectPoint2
                    mfX2 = fXTemp
                    mfY2 = fYTemp
                ' The whole fan moves by the pointer's change since the last event: an anchor X of
                ' 10 and a pointer X of 12 add 2 to both mfX1 and mfX2.
                Case enuSelect.enuSelectAll
                    mfX1 += fXTemp - mfX
                    mfY1 += fYTemp - mfY
                    mfX2 += fXTemp - mfX
                    mfY2 += fYTemp - mfY
            End Select
            ' The anchor follows the pointer, so the next move adds only the new difference.
            mfX = fXTemp
            mfY = fYTemp

            Call Me.Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    '+***************************************************************************
    'Summary.: Handles MouseUp event.
    '-***************************************************************************
    Public Overrides Function MouseUp( _
            ByVal nButton As enuMouseButtons, _
            ByVal nShift As enuKeyMasks, _
            ByVal fX As Single, _
            ByVal fY As Single, _
            ByVal fOri_X As Single, _
            ByVal fOri_Y As Single, _
            ByVal fWidth As Single, _
            ByVal fHeight As Single _
            ) As Boolean
        'Input.& Output.: -
        'Created.: 13.10.03
        'Parameters.:
        '   Name.........: nButtom
        '   Dependencies.: -
        '   Note.........: -
        '***************************************************************************
        Dim sSource As String = String.Empty

        Try
            If Not mbMouseIn Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            ' Order matters here: this Draw still runs with the XOR pen and erases the drag image,
            ' then mbMouseIn is cleared, so the Draw after rounding paints the final fan with the
            ' copy pen.
            Call Me.Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mbMouseIn = False

            ' X snaps to whole positions with Math.Round, which rounds halves to even: 12.4 and
            ' 12.5 both give 12.
            mfX1 = CType(Math.Round(mfX1), Single)
            mfX2 = CType(Math.Round(mfX2), Single)

            Call Me.Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mnSelect = enuSelect.enuSelectNone

            ' GraphChange is called only when a coordinate differs from its MouseDown value after
            ' rounding, so a plain click, or a drag that ends where it began, reports nothing.
            If mfX1Orig <> mfX1 Or _
                mfX2Orig <> mfX2 Or _
                mfY1Orig <> mfY1 Or _
                mfY2Orig <> mfY2 Then
                moPCD.GraphChange(Me)
            End If
            MouseUp = True

        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    '+***************************************************************************
    'Summary.: Gets graph name.
    '-***************************************************************************
    Public Overrides ReadOnly Property Name() As String
        Get
            'Input.& Output.: -
            'Created.: 26.12.03
            '***************************************************************************
            Dim sSource As String = String.Empty

            Try
                ' The symbol is appended only when a data source is attached.
                Name = "CDrawGannFan: "
                If Not moDP Is Nothing Then Name &= moDP.Symbol
            Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
                vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property
    '+***************************************************************************
    'Summary.: Gets/sets selection state (graph is selected by user).
    '-***************************************************************************
    Public Overrides Property Selected() As Boolean
        'Input.& Output.: -
        'Created.: 12.10.03
        '***************************************************************************
        Get
            Dim sSource As String = String.Empty

            Try
                ' The getter reads mbSelected, which controls the handles and the label and is
                ' kept by the setter.
                Selected = mbSelected
            Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
                vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set( _
            ByVal Value As Boolean)
            ' DrawSelection runs only on an actual change, so setting the same state twice draws
            ' the handles once.
            Dim bRedraw As Boolean = Not mbSelected = Value
            mbSelected = Value
            If bRedraw Then Call Me.DrawSelection()
        End Set
    End Property
    '+***************************************************************************
    'Summary.: Sets graph specific properties.
    '-***************************************************************************
    Public Overrides Sub SetProperties( _
            ByVal nPropId As Short, _
            ByVal Value As Object)
        'Input.& Output.: -
        'Created.: 08.02.04
        'Note....: nPropId.Language spec.dependent
        '***************************************************************************
        Dim sSource As String = String.Empty
        Dim bPictureRedraw As Boolean

        Try
            ' Stores the value for nPropId; X values arrive as dates and are converted to user
            ' positions with the fan's saved periodicity and compression.
            Select Case nPropId
                    '100 - 999 Graph specific values
                Case enuGraphSettings.enuLineStyle : moSettings.lLineStyle = CType(Value, Integer)
                Case enuGraphSettings.enuLineWidth : moSettings.lLineWidth = CType(Value, Integer)
                Case enuGraphSettings.enuColor : moSettings.lColor = CType(Value, Integer)
                Case enuGraphSettings.enuX1
                    ' Without a data source an incoming X date is dropped, not stored; enuX2 is
                    ' treated the same way.
                    If Not moDP Is Nothing Then
                        mfX1 = ConvertDateToTBO(CType(Value, Date), moDP, moSettings.bShowAcrossTimeframes, _
                                                CType(moSettings.nPeriod, enuPeriodicity), moSettings.nCompression)
                    End If
                Case enuGraphSettings.enuX2
                    If Not moDP Is Nothing Then
                        mfX2 = ConvertDateToTBO(CType(Value, Date), moDP, moSettings.bShowAcrossTimeframes, _
                                                CType(moSettings.nPeriod, enuPeriodicity), moSettings.nCompression)
                    End If
                Case enuGraphSettings.enuY1 : mfY1 = CType(Value, Single)
                Case enuGraphSettings.enuY2 : mfY2 = CType(Value, Single)
                Case enuGraphSettings.enuTag : moSettings.lTag = CType(Value, Integer)
                Case enuGraphSettings.enuGraphType : moSettings.GraphType = CType(Value, enuGraphType)

                    '-1000 - -10000 Generic values
                Case modGraphMain.enuGraphPropIds.enuChartZone : moSettings.nChartZone = CType(Value, EldeLin.enuPCDChartZone)
                Case modGraphMain.enuGraphPropIds.enuPeriodicity : moSettings.nPeriod = CType(Value, EldeLin.enuPeriodicity)
                Case modGraphMain.enuGraphPropIds.enuCompression : moSettings.nCompression = CType(Value, Short)
                Case modGraphMain.enuGraphPropIds.enuTPExchange : moSettings.sTPExchange = CType(Value, String)
                ' Only this property sets bPictureRedraw, so only it makes the code below call
                ' GraphChange on the picture.
                Case modGraphMain.enuGraphPropIds.enuShowAcrossTimeframes
                    moSettings.bShowAcrossTimeframes = CType(Value, Boolean)
                    bPictureRedraw = True
                ' The measure ids, like any unknown id, are accepted and ignored.
                Case modGraphMain.enuGraphPropIds.enuMeasureUnit
                Case modGraphMain.enuGraphPropIds.enuMeasureIndicatorParams

                Case Else
            End Select
            If bPictureRedraw And Not moPCD Is Nothing Then
                moPCD.GraphChange(Me)
            End If

        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    '+***************************************************************************
    'Summary.: Sets graph specific settings.
    '-***************************************************************************
    Public Overrides Sub SetSettings(ByVal oValue() As Byte)
        'Created.: 07.02.04
        '***************************************************************************
        Dim sSource As String = String.Empty

        Try
            ' Loads the settings from the binary form that GetSettings writes, then restores the
            ' placed flag from it.
            moSettings.LoadFromBinary(oValue)
            mbRealLine = CBool(moSettings.nRealLine)
            ' Coordinates are rebuilt only for a placed fan with a data source and both dates set;
            ' otherwise the live coordinates keep their values, and Initialize converts the dates
            ' once a data source is attached.
            If mbRealLine And _
            Not moDP Is Nothing And _
            moSettings.dX1 <> Nothing And _
            moSettings.dX2 <> Nothing Then
                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, CType(moSettings.nPeriod, enuPeriodicity), moSettings.nCompression)
                mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, CType(moSettings.nPeriod, enuPeriodicity), moSettings.nCompression)
                mfY1 = moSettings.fY1
                mfY2 = moSettings.fY2
            End If

        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    '+***************************************************************************
    'Summary.: Sets graph tag.
    '-***************************************************************************
    Public Overrides Sub SetTag(ByVal oValue As Object)
        'Input.& Output.: -
        'Created.: 07.02.04
        '***************************************************************************
        Dim sSource As String = String.Empty

        Try
            moSettings.lTag = CType(oValue, Integer)
        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    '+***************************************************************************
    'Summary.: Gets Type property.
    '-***************************************************************************
    Public Overrides ReadOnly Property Type() As enuGraphType
        Get
            'Input.& Output.: -
            'Created.: 12.10.03
            '***************************************************************************
            Dim sSource As String = String.Empty

            Try
                Type = enuGraphType.enuGraphTypeGannFan
            Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
                vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property
    '+***************************************************************************
    'Summary.: Checks if graph is hit at the point to be deleted.
    '-***************************************************************************
    Public Overrides Function Delete( _
            ByVal fX As Single, _
            ByVal fY As Single, _
            ByVal fOri_X As Single, _
            ByVal fOri_Y As Single, _
            ByVal fWidth As Single, _
            ByVal fHeight As Single _
            ) As Boolean
        'Input.& Output.: -
        'Created.: 14.10.03
        '***************************************************************************
        Dim sSource As String = String.Empty

        Try
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
            ' With bBoxes False the handles are ignored, so only a hit on a fan line counts; for a
            ' fan not yet placed, DoSelection reports enuSelectPoint2 and this returns True.
            Dim enuSelect As enuSelect = Me.DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)
            Delete = Not enuSelect = enuSelect.enuSelectNone
        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    '+***************************************************************************
    'Summary.: Handles setting of graph properties.
    '-***************************************************************************
    Public Overrides Function DoSettings( _
            ByVal oParent As Object) As Boolean
        'Input.& Output.: -
        'Created.: 07.02.04
        '***************************************************************************
        Dim sSource As String = String.Empty

        Try
            ' Opens the trend-line settings dialog on this graph; it is shown modally and disposed
            ' after SettingsChanged has been read.
            Dim oFrmTrendLineSet As New frmTrendLineSet
            oFrmTrendLineSet.Initialize(Me, moPCD)
            oFrmTrendLineSet.Text = TL("Gann Fan Study Settings")
            oFrmTrendLineSet.ShowDialog()
            DoSettings = oFrmTrendLineSet.SettingsChanged
            oFrmTrendLineSet.Dispose()

        Catch e As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            modOTError.LogError(e, Err.Number, Err.Description, e.StackTrace & _
            vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

#End Region

#Region "Constructor"
#End Region

#Region "Explicitly implemented interfaces"
#End Region

#Region "Private routines"
    ''' <summary>
    ''' Draws a 7 by 7 pixel box around each endpoint in device coordinates with a solid one-pixel
    ''' pen; during a drag the XOR pen lets a repeated call erase the boxes. It uses moPCD without
    ''' checking it for Nothing.
    ''' </summary>
    Private Sub DrawSelection()
        'Input.& Output.: -
        'Created.: 02.10.03
        'Modif...: 18.10.03 - line width is supported
        '***************************************************************************
        Dim fX1Dev, fY1Dev, fX2Dev, fY2Dev As Single

        'Get dev coords
        fX1Dev = moPCD.XUserToDev(mfX1, mlScale)
        fY1Dev = moPCD.YUserToDev(mfY1, mlScale)
        fX2Dev = moPCD.XUserToDev(mfX2, mlScale)
        fY2Dev = moPCD.YUserToDev(mfY2, mlScale)

        'Store previous line style.and draw mode
        Dim oOldDrawMode As enuPCDDrawMode = moPCD.DrawMode
        ' Style, width and draw mode are saved and put back; the color and the DrawScale of 0 set
        ' below stay on the picture.
        Dim oOldStyle As enuLineStyle = moPCD.LineStyle
        Dim nOldWidth As Short = moPCD.LineWidth

        moPCD.DrawMode = IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)
        moPCD.LineStyle = 0
        moPCD.LineWidth = 1
        moPCD.ForeColor = moSettings.lColor
        moPCD.DrawScale = 0

        'Draw boxes
        moPCD.Line(enuLineFlags.B, fX1Dev - 3, fY1Dev - 3, fX1Dev + 3, fY1Dev + 3, 0, HighLightColor(moPCD.BackColor))
        moPCD.Line(enuLineFlags.B, fX2Dev - 3, fY2Dev - 3, fX2Dev + 3, fY2Dev + 3, 0, HighLightColor(moPCD.BackColor))

        moPCD.LineStyle = oOldStyle
        moPCD.LineWidth = nOldWidth

        moPCD.DrawMode = oOldDrawMode
    End Sub
    ''' <summary>
    ''' Copies only color, line style, line width and the across-timeframes flag from a defaults
    ''' blob; the coordinates, timeframe and tag in moSettings are left untouched.
    ''' </summary>
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)
        Dim oSettings As New CDrawSettingsGannFan

        oSettings.LoadFromBinary(abySettings)
        With moSettings
            .lColor = oSettings.lColor
            .lLineStyle = oSettings.lLineStyle
            .lLineWidth = oSettings.lLineWidth
            .bShowAcrossTimeframes = oSettings.bShowAcrossTimeframes
        End With
    End Sub
    '+***************************************************************************
    'Summary.: Handles selection/deselection of graph.
    '-***************************************************************************
    Private Function DoSelection( _
            ByVal x As Single, _
            ByVal y As Single, _
            ByVal fOri_X As Single, _
            ByVal fOri_Y As Single, _
            ByVal fWidth As Single, _
            ByVal fHeight As Single, _
            Optional ByRef bBoxes As Boolean = True _
            ) As enuSelect
        'Input.& Output.: -
        'Calling.Funcs.: PointOnSegment
        'Modif...: 18.10.03 07:17:51
        '***************************************************************************
        Dim fStartX1Dev, fStartY1Dev As Single
        Dim fEndX1Dev, fEndY1Dev As Single
        Dim fY2Dev As Single

        ' Default answer when the point misses everything.
        DoSelection = enuSelect.enuSelectNone
        ' A fan not yet placed claims every point as its second handle, so MouseDown can start
        ' drawing it anywhere.
        If Not mbRealLine Then
            'Select end of line (line is re-drawn)
            DoSelection = enuSelect.enuSelectPoint2
            Exit Function
        End If
        'Get dev coords
        fStartX1Dev = moPCD.XUserToDev(mfX1, mlScale)
        fStartY1Dev = moPCD.YUserToDev(mfY1, mlScale)
        fEndX1Dev = moPCD.XUserToDev(mfX2, mlScale)
        fEndY1Dev = moPCD.YUserToDev(mfY2, mlScale)

        'Check if mouse is in rectangle
        Dim fMinX, fMinY, fMaxX, fMaxY As Single
        ' Panel rectangle from origin and size; taking Min and Max keeps the range valid for a
        ' negative width or height, and a point outside it never hits.
        fMinX = fOri_X
        fMinY = fOri_Y
        fMaxX = fOri_X + fWidth
        fMaxY = fOri_Y + fHeight

        If x >= Math.Min(fMinX, fMaxX) And x <= Math.Max(fMinX, fMaxX) And _
            y >= Math.Min(fMinY, fMaxY) And y <= Math.Max(fMinY, fMaxY) _
            Then

            ' Handles are tested before lines, and handle 1 before handle 2: each counts as hit
            ' when the point is within 3 pixels on both axes, a 7 by 7 square like the drawn box.
            If bBoxes And _
                Math.Abs(x - fStartX1Dev) <= 3 And _
                Math.Abs(y - fStartY1Dev) <= 3 Then
                'Mouse is in 1 box
                Return enuSelect.enuSelectPoint1
            ElseIf bBoxes And _
                Math.Abs(x - fEndX1Dev) <= 3 And _
                Math.Abs(y - fEndY1Dev) <= 3 Then
                'Mouse is in 2 box
                Return enuSelect.enuSelectPoint2
            Else
                Dim i As Integer

                ' Each fan line is tested from point 1 to its end at mfX2 and mafY(i), with 4
                ' passed to PointOnSegment as its last argument. mafY holds the ends computed by
                ' the last Draw, so this follows the fan as last drawn.
                For i = 0 To mafY.Length - 1

                    fY2Dev = moPCD.YUserToDev(mafY(i), mlScale)

                    If PointOnSegment( _
                                x, y, _
                                fStartX1Dev, fStartY1Dev, _
                                fEndX1Dev, fY2Dev, 4) _
                                Then
                        'Mouse is on line
                        Return enuSelect.enuSelectAll
                    End If
                Next
            End If
        End If
    End Function
    ''' <summary>
    ''' Fills mafY with each line's end price, y1 + slope x (y2 - y1); with y1 = 100 and y2 = 110,
    ''' slope 0.125 gives 101.25, slope 0.5 gives 105 and slope 8 gives 180. Draw calls it just
    ''' before painting the lines.
    ''' </summary>
    Private Sub CalculateGannFanLines()
        ' With both points at the same X, mafY and mfLastX keep their previous values.
        If mfX1 = mfX2 Then Exit Sub

        Dim i As Integer

        For i = 0 To mafY.Length - 1
            mafY(i) = mfY1 + mafSlopes(i) * (mfY2 - mfY1)
        Next

        ' Reassigns point 2's Y from the 1x1 line, which with slope 1 equals mfY2 up to float
        ' rounding; mfLastX becomes mfX2.
        mfY2 = mafY(4)
        mfLastX = mfX2
    End Sub
    '+***************************************************************************
    'Summary.: Draws angle label.
    '-***************************************************************************
    Private Sub DrawLabel( _
            ByVal sLabel As String, _
            ByVal fX As Single, _
            ByVal fY As Single)
        'Input.& Output.: -
        'Called.Func.2.: -
        'Calling.Subs..: CDrawText.Draw
        'Created.: 12.02.04
        '***************************************************************************
        Dim fXOffset, fYOffset As Single
        Dim nOldScale As Integer

        ' The size of 2 device pixels in user units on each axis, found by converting device
        ' positions 2 and 0.
        fXOffset = Math.Abs(moPCD.XDevToUser(2, mlScale) - moPCD.XDevToUser(0, mlScale))
        fYOffset = Math.Abs(moPCD.YDevToUser(2, mlScale) - moPCD.YDevToUser(0, mlScale))

        ' The Y offset is negative when point 1 lies left of point 2 and positive otherwise, so
        ' the side the label moves to depends on the fan's direction.
        fYOffset = Math.Abs(fYOffset) * CType(IIf(mfX1 < mfX2, -1, 1), Single)

        ' DrawScale is 0 while the text is placed in device coordinates and is restored
        ' afterwards.
        nOldScale = moPCD.DrawScale
        moPCD.DrawScale = 0

        ' The label point moves 2 pixels left in X and 2 pixels in Y by the signed offset before
        ' being converted to device coordinates.
        Dim fXDev1 As Single = moPCD.XUserToDev(fX - fXOffset, mlScale)
        Dim fYDev As Single = moPCD.YUserToDev(fY + fYOffset, mlScale)

        'Draw
        moPCD.Text(sLabel, fXDev1, fYDev, 0, 0, _
            moPCD.Palette(enuPCDPalette.enuPalGraphText), Nothing, _
            enuTextFormat.enuTextFormatCenter)
        moPCD.DrawScale = nOldScale
    End Sub
#End Region

#Region "Event handlers"
#End Region

    Public Sub New()
        ' Each instance owns its settings object, which Initialize, SetSettings and SetProperties
        ' then fill.
        moSettings = New CDrawSettingsGannFan
        ' The fan lines 1x8, 1x4, 1x3, 1x2, 1x1, 2x1, 3x1, 4x1 and 8x1 as parts of the rise from
        ' point 1 to point 2; the fifth (1x1) is the main line through point 2.
        mafSlopes = New Single() {0.125F, 0.25F, 1 / 3.0F, 0.5F, 1, 2, 3, 4, 8}
        ' mafY gets one entry per slope, nine in all, so CalculateGannFanLines, Draw and
        ' DoSelection can index both arrays together.
        ReDim mafY(mafSlopes.Length - 1)
    End Sub

End Class
