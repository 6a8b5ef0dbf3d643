' Implements a chart drawing object that marks a single point with a circle and a cross, can be
' placed and dragged with the mouse, and is saved and restored as settings bytes. The point lives
' in mfX1 (the chart's time axis coordinate) and mfY1 (price), and is stored in the settings as a
' date so that it can be converted back against whichever data provider is attached. Initialize or
' SetSettings turn the stored date back into mfX1, and GetSettings turns it into a date again.
' MouseDown hit-tests through DoSelection and starts a drag. MouseMove erases and redraws with an
' XOR pen, and MouseUp snaps the position and notifies the picture. The viewport cached by Draw
' and MouseDown is reused by the mouse handlers, which get no viewport of their own.
Imports EldeLin
Imports OSUtility.modGraphUtils
Imports VB = Microsoft.VisualBasic
Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>
''' The ComClass attribute exposes the class to COM, using the given class and interface GUIDs.
''' </summary>
<Microsoft.VisualBasic.ComClass("FC358478-CF59-4394-AD11-92E1D80A488C", "BFCE3EF0-FBAA-420E-AA3C-5AE0DB3EB251")> _
Public Class CDrawTarget
    Inherits CGraphBase

#Region "Declarations"

    Private moPCD As IOTPicture           'Screen object
    ''' <summary>
    ''' Holds the hit-test result captured on a left-button MouseDown; MouseMove uses it to decide
    ''' how the point follows the cursor, and MouseUp resets it to enuSelectNone.
    ''' </summary>
    Private mnSelect As enuSelect               'Is the graph selected?

    Private mbSelected As Boolean               'VB Selected
    ''' <summary>
    ''' Becomes True on the first left-click placement, or when it is restored from settings or
    ''' SetProperties; while False, DoSelection reports any click as enuselectpoint2 so the next
    ''' MouseDown places the point.
    ''' </summary>
    Private mbRealLine As Boolean           'Real Line (When track mouse up we have something that is not drawn with invalid x2 and y2 values
    ''' <summary>
    ''' While True, Draw and DrawSelection use the XOR pen, so drawing the same image twice erases
    ''' it; MouseMove and MouseUp do nothing unless it is set.
    ''' </summary>
    Private mbMouseIn As Boolean            'Flag to check if MouseMove event is active

    Private moSettings As CDrawSettingsTarget   'Graphs settings

    ''' <summary>
    ''' The target's single point, with X on the chart's time axis and Y in price units; this is
    ''' what gets persisted and dragged.
    ''' </summary>
    Private mfX1 As Single                      'Coords in TBO
    Private mfY1 As Single
    ''' <summary>
    ''' Snapshotted on MouseDown so that MouseUp can tell whether the drag moved the point before
    ''' raising GraphChange.
    ''' </summary>
    Private mfX1Orig As Single      'Original values before startting dragging the line
    Private mfY1Orig As Single      'Original values before startting dragging the line
    ''' <summary>
    ''' Last cursor position in user units; MouseMove uses it as the anchor for incremental
    ''' whole-object moves.
    ''' </summary>
    Private mfX As Single
    Private mfY As Single
    ''' <summary>
    ''' Viewport cached from Draw and MouseDown, because MouseMove and MouseUp redraw with these
    ''' values instead of the ones they receive.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single

    ''' <summary>
    ''' Sizes in device pixels; Draw converts them to user units, and DoSelection uses them directly
    ''' as pixel tolerances around the centre.
    ''' </summary>
    Private mfRadius As Single          'Controls for the circle on screen
    Private mfLen As Single

#End Region

#Region "Graph Properties"

    ''' <summary>
    ''' Renders the circle and the cross at mfX1/mfY1. While a drag is active it also draws a
    ''' date/time and price label above the cross, all in XOR mode so that MouseMove can erase the
    ''' image by drawing it again.
    ''' </summary>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)

        Dim dtDate As Date
        Dim sDate As String
        Dim fTH As Single
        Dim sNativeException As String = String.Empty

        Try

            ' Nothing is drawn without a picture, a data provider, or at least one record.
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Sub
            If moDP.NumRec = 0 Then Exit Sub

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            ' The selection box is drawn before DrawScale is switched to mlScale, because
            ' DrawSelection works in device pixels with a scale of 0.
            If mbSelected Then Call DrawSelection()

            ' The caller's draw mode is saved and restored at the end, so the picture's state is
            ' unchanged afterwards.
            Dim nOldDrawMode As enuPCDDrawMode = moPCD.DrawMode
            Dim nLineStyle As enuLineStyle = moSettings.lLineStyle

            'Set the color and draw mode
            moPCD.DrawMode = VB.IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)
            moPCD.DrawScale = mlScale

            moPCD.ForeColor = moSettings.lColor
            moPCD.LineStyle = nLineStyle
            moPCD.LineWidth = moSettings.lLineWidth

            'Define the circle radius
            'Coords in UOM
            Dim fRadius_X As Single = moPCD.XDevToUser(mfRadius, mlScale) - moPCD.XDevToUser(0, mlScale)
            ' A pixel length becomes a user-unit length by converting both it and 0 and taking the
            ' difference; for example, if YDevToUser(0) gives 120.0 and YDevToUser(mfRadius) gives
            ' 118.5, the radius is -1.5 user units. The Y axis gets its own value because its
            ' scale differs from X.
            Dim fRadius_Y As Single = moPCD.YDevToUser(mfRadius, mlScale) - moPCD.YDevToUser(0, mlScale)
            Dim fLen_X As Single = moPCD.XDevToUser(mfLen, mlScale) - moPCD.XDevToUser(0, mlScale)
            Dim fLen_Y As Single = moPCD.YDevToUser(mfLen, mlScale) - moPCD.YDevToUser(0, mlScale)

            'Draw the circle
            'Coords in UOM
            moPCD.Arc(mfX1 - fRadius_X, mfY1 - fRadius_Y, mfX1 + fRadius_X, mfY1 + fRadius_Y, 0, 0, moSettings.lColor, 0, 0, 0)


            If mbMouseIn Then
                ' The label shows the time of day on intraday periods and the short date
                ' otherwise.
                dtDate = moDP.TradePeriodPC.ConvertTBOToDate(mfX1)
                sDate = If(moDP.Period.Intraday, dtDate.ToLongTimeString, dtDate.ToShortDateString)

                ' Labels stack above the point starting 1.5 cross-lengths away; each following
                ' line is offset by one more text height fTH, converted to user units the same way
                ' as the radius.
                moPCD.Text(sDate, mfX1, mfY1 - 1.5F * fLen_Y, 0, 0, moSettings.lColor, Nothing, enuTextFormat.enuTextFormatHCenter Or enuTextFormat.enuTextFormatTop)

                fTH = moPCD.YDevToUser(moPCD.TextHeight(sDate), mlScale) - moPCD.YDevToUser(0, mlScale)

                ' Intraday labels have three lines (time, date, price rounded to 2 decimals);
                ' other periods have two (date, price).
                If moDP.Period.Intraday Then
                    moPCD.Text(dtDate.ToShortDateString, mfX1, mfY1 - 1.5F * fLen_Y - fTH, 0, 0, moSettings.lColor, Nothing, enuTextFormat.enuTextFormatHCenter Or enuTextFormat.enuTextFormatTop)
                    moPCD.Text(Math.Round(mfY1, 2).ToString, mfX1, mfY1 - 1.5F * fLen_Y - 2 * fTH, 0, 0, moSettings.lColor, Nothing, enuTextFormat.enuTextFormatHCenter Or enuTextFormat.enuTextFormatTop)
                Else
                    moPCD.Text(Math.Round(mfY1, 2).ToString, mfX1, mfY1 - 1.5F * fLen_Y - fTH, 0, 0, moSettings.lColor, Nothing, enuTextFormat.enuTextFormatHCenter Or enuTextFormat.enuTextFormatTop)
                End If
            End If

            'Draw the target using cross
            'Coord in UOM
            moPCD.LineIntoMargin(0, mfX1 - fLen_X, mfY1, mfX1 + fLen_X, mfY1, moSettings.lColor)
            ' The two arms extend fLen_X and fLen_Y on each side of the point, giving a cross
            ' centred on mfX1/mfY1.
            moPCD.LineIntoMargin(0, mfX1, mfY1 - fLen_Y, mfX1, mfY1 + fLen_Y, moSettings.lColor)

            'Reset draw mode to normal
            moPCD.DrawScale = 0
            ' Restoring DrawScale to 0 leaves the picture in device units for whatever draws next.
            moPCD.DrawMode = nOldDrawMode

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            ' Only exceptions accepted by FilterNativeException reach this handler, which fills
            ' sNativeException with native details; any others propagate to the caller.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Sub

    ''' <summary>
    ''' Maps a property id onto the settings or the point. X1 is returned as a date, and ids with no
    ''' meaning for a single-point target return 0 or False.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object

        Dim sNativeException As String = String.Empty

        Try

            Select Case nPropId

                Case enuGraphProperties.enuLineStyle
                    GetProperties = moSettings.lLineStyle

                Case enuGraphProperties.enuLineWidth
                    GetProperties = moSettings.lLineWidth

                Case enuGraphProperties.enuColor
                    GetProperties = moSettings.lColor

                Case enuGraphProperties.enuX1
                    If moDP IsNot Nothing Then
                        ' Converts using the period and compression stored with the target rather
                        ' than the chart's current ones, so the date matches the timeframe it was
                        ' drawn in.
                        GetProperties = modGraphMain.ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        ' Without a data provider there is nothing to convert against, so the
                        ' current time is returned.
                        GetProperties = Now
                    End If

                Case enuGraphProperties.enuY1
                    GetProperties = mfY1

                Case enuGraphProperties.enuX2
                    ' A target has one point, so the second-point coordinates are always 0.
                    GetProperties = 0

                Case enuGraphProperties.enuY2
                    GetProperties = 0

                Case enuGraphProperties.enuTAG
                    GetProperties = moSettings.lTag

                Case enuGraphProperties.enuGraphType
                    GetProperties = moSettings.GraphType

                Case enuGraphProperties.enuChartZone
                    GetProperties = moSettings.nChartZone

                Case enuGraphProperties.enuPeriod
                    GetProperties = moSettings.nPeriod

                Case enuGraphProperties.enuCompression
                    GetProperties = moSettings.nCompression

                Case enuGraphProperties.enuTPExchange
                    GetProperties = moSettings.sTPExchange

                Case enuGraphProperties.enuShowAcrossTimeframes
                    GetProperties = moSettings.bShowAcrossTimeframes

                Case enuGraphProperties.enuGraphPoints
                    ' Returns a one-element array holding mfX1/mfY1 in chart units, not as a date.
                    GetProperties = GraphPoints()

                Case enuGraphProperties.enuTrue3D
                    GetProperties = False

                Case Else
                    ' Unrecognised ids return 0 rather than raising.
                    GetProperties = 0
            End Select

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' Serialises the settings after copying the live point into them; it returns Nothing while
    ''' IsEmpty is True.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()

        Dim sNativeException As String = String.Empty

        'Store the current location config

        Try

            If IsEmpty Then GetSettings = Nothing : Exit Function

            If Not moDP Is Nothing Then
                ' dX1 is refreshed only when the chart still shows the period and compression
                ' stored with the target; otherwise the previously saved date is kept and only the
                ' price is updated.
                If moDP.Periodicity = moSettings.nPeriod AndAlso moDP.Compression = moSettings.nCompression Then moSettings.dX1 = modGraphMain.ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                moSettings.fY1 = mfY1
            End If

            ' In VB, True is -1, so negating it gives 1; a placed target stores nRealLine = 1 and
            ' an unplaced one stores 0, which SetSettings reads back with "<> 0".
            moSettings.nRealLine = CType(-(mbRealLine), Byte)

            GetSettings = moSettings.WriteToBinary

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Function

    Public Overrides Function GetTag() As Object

        Dim sNativeException As String = String.Empty

        Try

            GetTag = moSettings.lTag

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' Attaches the picture and data provider. It then either re-positions an already placed target
    ''' from its saved date, or sets up a new one with defaults and the provider's current
    ''' timeframe.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)

        Dim sNativeException As String = String.Empty
        Dim abySettings() As Byte

        Try

            moDP = oDP
            moPCD = oPicture

            ' Without a provider, neither branch can run; the picture reference is still kept.
            If moDP Is Nothing Then Exit Sub

            If mbRealLine Then  'Picture moving or dp moving
                ' A zero OLE Automation date means no point was saved, so the target is treated as
                ' unplaced and will be placed by the next click.
                If moSettings.dX1 <> Date.FromOADate(0) Then
                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfY1 = moSettings.fY1
                Else
                    mbRealLine = False
                End If
            Else    'Graph instanced
                ' A new target takes the picture's stored defaults for this graph type if there
                ' are any; otherwise it takes the palette's graph-line colour.
                If moPCD.GetDefaultSettings(moSettings.GraphType, abySettings) Then
                    SetDefaultSettings(abySettings)
                Else
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
                End If

                ' Recording the provider's timeframe here is what makes later date conversions and
                ' the GetSettings period check refer to the chart it was drawn on.
                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Sub

    Public Overrides ReadOnly Property IsEmpty() As Boolean

        Get

            Dim sNativeException As String = String.Empty

            Try

                ' True only when a provider is attached, the target is not selected, and mfX1 is
                ' at or below 0. For example, a new unselected target with mfX1 = 0 is empty, so
                ' GetSettings returns Nothing for it.
                IsEmpty = (Not moDP Is Nothing And Not mbSelected And mfX1 <= 0)

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

            End Try

        End Get

    End Property

    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean

        Dim sNativeException As String = String.Empty

        Try

            ' A target never reports itself as outdated, whatever range is passed.
            IsOutdated = False

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Function

#End Region

#Region "Mouse Management"

    ''' <summary>
    ''' Hit-tests the click and, on a left click, starts a drag. An unplaced target is placed at the
    ''' click. The return value and the Selected property both reflect whether anything was hit.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sNativeException As String = String.Empty
        Dim nSelect As enuSelect

        Try

            ' The viewport is cached before any early exit, so the later MouseMove and MouseUp
            ' redraws use this click's geometry.
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            If mbMouseIn Then
                ' If a previous drag never got its MouseUp, it is finished here first, so its XOR
                ' image is erased and its change is reported.
                Call MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            'Do we click inside the line?
            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, True)

            ' The button value is treated as a bit mask, so the branch runs whenever the
            ' left-button bit is set.
            If nButton And enuMouseButtons.enuLeftButton Then

                'We save the original coords in coase we loose it quickly
                mfX1Orig = mfX1
                mfY1Orig = mfY1

                mnSelect = nSelect
                ' The enum is converted to Boolean, so any non-zero hit (point or whole) starts a
                ' drag, and enuSelectNone leaves it off.
                mbMouseIn = mnSelect

                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)

                'We add the second point if is the first time we add the object
                If Not mbRealLine Then
                    mbRealLine = True
                    mfX1 = mfX
                    mfY1 = mfY
                End If

            End If

            MouseDown = nSelect

            'Needed to trace the actual selection status outside
            Me.Selected = nSelect

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' During a drag, erases the previous XOR image, moves the point, and draws it again at the new
    ''' position; it returns True whenever it handled the move.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim fCurrentX As Single
        Dim fCurrentY As Single
        Dim sNativeException As String = String.Empty

        Try

            If Not mbMouseIn Then Exit Function
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            MouseMove = True

            ' Drawing the same XOR image a second time removes it from the screen.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            'Convert the coords to INT object
            'DevToTBO does not work good because do not consider the point position on the x axis
            Dim bRecalcX As Boolean = moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuselectpoint2)
            moPCD.PointDevToUser(fX, fY, fCurrentX, fCurrentY, bRecalcX, mlScale)

            Select Case mnSelect

                Case enuSelect.enuSelectPoint1, enuSelect.enuselectpoint2

                    mfX1 = fCurrentX
                    mfY1 = fCurrentY

                Case enuSelect.enuSelectAll
                    ' Whole-object moves add the cursor's movement since the last event; for
                    ' example, with mfX = 10, a current X of 12 and mfX1 = 50, mfX1 becomes 52.
                    mfX1 = mfX1 + (fCurrentX - mfX)
                    mfY1 = mfY1 + (fCurrentY - mfY)

            End Select

            'Memorize the current pos and draw the new graph.
            mfX = fCurrentX
            ' Updating the anchor makes the next event's offset incremental, not cumulative from
            ' the MouseDown position.
            mfY = fCurrentY


            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' Ends a drag: it erases the XOR image, snaps X to a whole value, redraws with the copy pen,
    ''' and reports a change only if the point moved.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sNativeException As String = String.Empty

        Try

            If Not mbMouseIn Then Exit Function
            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function


            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            ' This is cleared before the second Draw, so the final image is drawn with the copy
            ' pen and without the drag label.
            mbMouseIn = False

            'Round the data
            mfX1 = Math.Round(mfX1)

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            mnSelect = enuSelect.enuSelectNone

            ' Comparing with the values saved in MouseDown avoids a GraphChange notification for a
            ' click that did not move anything.
            If mfX1Orig <> mfX1 Or mfY1Orig <> mfY1 Then moPCD.GraphChange(Me) 'Changed preferences

            MouseUp = True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Function

#End Region

#Region "Graph Management"

    ''' <summary>
    ''' Gives a label made of the class name, followed by the provider's symbol when one is
    ''' attached.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get

            Dim sNativeException As String = String.Empty

            Try

                Name = "CDrawTarget: "
                If Not moDP Is Nothing Then Name = Name & moDP.Symbol

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

            End Try

        End Get
    End Property

    ''' <summary>
    ''' Storing the new value before DrawSelection runs matters, because DrawSelection reads the
    ''' current drag state to choose its pen.
    ''' </summary>
    Public Overrides Property Selected() As Boolean

        Get

            Dim sNativeException As String = String.Empty

            Try

                ' Reads the value stored by the setter.
                Selected = mbSelected

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

            End Try

        End Get
        Set(ByVal Value As Boolean)

            ' The box is drawn only on an actual change, so setting the same value again does not
            ' draw it a second time.
            Dim bDrawSelection As Boolean = mbSelected <> Value
            mbSelected = Value
            If bDrawSelection Then Call DrawSelection()

        End Set
    End Property

    ''' <summary>
    ''' Writes a property id into the settings or the point. Only the ShowAcrossTimeframes change
    ''' notifies the picture; other changes are silent.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal Value As Object)

        Dim sNativeException As String = String.Empty
        Dim bNotify As Boolean

        Try

            Select Case nPropId

                Case enuGraphProperties.enuLineStyle
                    moSettings.lLineStyle = CInt(Value)

                Case enuGraphProperties.enuLineWidth
                    moSettings.lLineWidth = CInt(Value)

                Case enuGraphProperties.enuColor
                    moSettings.lColor = CInt(Value)

                Case enuGraphProperties.enuX1
                    If moDP IsNot Nothing Then
                        ' The date is converted with the stored period and compression; without a
                        ' provider the value is ignored and mfX1 stays as it was.
                        mfX1 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    End If
                Case enuGraphProperties.enuY1
                    mfY1 = CSng(Value)

                Case enuGraphProperties.enuX2
                    'Not used

                Case enuGraphProperties.enuY2
                    'Not used

                Case enuGraphProperties.enuTAG
                    moSettings.lTag = CInt(Value)

                Case enuGraphProperties.enuGraphType
                    moSettings.GraphType = CInt(Value)

                Case enuGraphProperties.enuChartZone
                    moSettings.nChartZone = CType(Value, Integer)

                Case enuGraphProperties.enuPeriod
                    moSettings.nPeriod = CType(Value, Integer)

                Case enuGraphProperties.enuCompression
                    moSettings.nCompression = CShort(Value)

                Case enuGraphProperties.enuTPExchange
                    moSettings.sTPExchange = CStr(Value)

                Case enuGraphProperties.enuRealLine
                    ' This flag decides whether Initialize re-positions from the saved date and
                    ' whether DoSelection treats the target as already placed.
                    mbRealLine = CBool(Value)

                Case enuGraphProperties.enuShowAcrossTimeframes
                    moSettings.bShowAcrossTimeframes = CBool(Value)
                    bNotify = True
                Case enuGraphProperties.enuGraphPoints
                    'Not used
            End Select

            If bNotify And Not moPCD Is Nothing Then moPCD.GraphChange(Me)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Sub

    ''' <summary>
    ''' Loads serialised settings and, when possible, restores the point from them straight away.
    ''' </summary>
    Public Overrides Sub SetSettings(ByVal oValue() As Byte)

        Dim sNativeException As String = String.Empty

        Try

            ' All fields are loaded first, because the placement flag and the saved date used
            ' below come from this data.
            moSettings.LoadFromBinary(oValue)

            mbRealLine = (moSettings.nRealLine <> 0)
            ' dX1 must be non-zero (a target has no second point), otherwise mfX1 and mfY1 keep
            ' their current values. If moDP is not set yet, mbRealLine is already restored here, so
            ' Initialize performs the conversion later.
            If mbRealLine And Not (moDP Is Nothing) And moSettings.dX1 <> Date.FromOADate(0) Then

                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfY1 = moSettings.fY1

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Sub

    ''' <summary>
    ''' Sets only the tag inside the settings; the value must be convertible to an Integer.
    ''' </summary>
    Public Overrides Sub SetTag(ByVal oValue As Object)

        Dim sNativeException As String = String.Empty

        Try

            moSettings.lTag = CInt(oValue)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Sub

    Public Overrides ReadOnly Property Type() As enuGraphType
        Get

            Dim sNativeException As String = String.Empty

            Try

                ' Always the target type, whatever the object's state.
                Type = enuGraphType.enuGraphTypeTarget

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

            End Try

        End Get
    End Property

#End Region

#Region "Graph Operations"

    ''' <summary>
    ''' Reports whether the given position hits the target, so the caller can decide to delete it.
    ''' The centre-box test is skipped, leaving the cross arms and the circle. An unplaced target
    ''' reports a hit, because DoSelection returns enuselectpoint2 for it.
    ''' </summary>
    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sNativeException As String = String.Empty
        Dim nSelect As enuSelect

        Try

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            'Do we click inside the line?
            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)

            Delete = nSelect <> enuSelect.enuSelectNone

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' Opens the settings dialog modally for this target and returns whether the dialog changed
    ''' anything; the form is disposed after its result has been read.
    ''' </summary>
    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean
        Dim oForm As frmTrendLineSet
        Dim sNativeException As String = String.Empty

        Try

            oForm = New frmTrendLineSet
            oForm.Initialize(Me, moPCD)

            oForm.Text = TL("Target Line Settings")
            oForm.ShowDialog()

            DoSettings = oForm.SettingsChanged
            oForm.Dispose()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeException)

            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & VB.vbCrLf & VB.vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & VB.vbCrLf & sNativeException, False)

        End Try

    End Function

#End Region

#Region "Private"

    ''' <summary>
    ''' Draws a small box around the point in device pixels, in a highlight colour derived from the
    ''' background. It saves and restores the line style, width and draw mode around the drawing.
    ''' </summary>
    Private Sub DrawSelection()

        ' Converted to device pixels, since the box is drawn with DrawScale 0.
        Dim fX_Dev As Single = moPCD.XUserToDev(mfX1, mlScale)
        Dim fY_Dev As Single = moPCD.YUserToDev(mfY1, mlScale)

        Dim nOldDrawMode As enuPCDDrawMode = moPCD.DrawMode
        Dim nOldLineStyle As enuLineStyle = moPCD.LineStyle
        Dim nOldLineWidth As Short = moPCD.LineWidth


        'Set the color and draw mode
        moPCD.DrawMode = VB.IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen)
        moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
        moPCD.LineWidth = 1

        moPCD.ForeColor = moSettings.lColor

        moPCD.DrawScale = 0
        ' The box runs from 3 pixels before to 3 pixels after the point on each axis, matching the
        ' 3-pixel centre hit zone in DoSelection.
        moPCD.LineIntoMargin(enuLineFlags.B, fX_Dev - 3, fY_Dev - 3, fX_Dev + 3, fY_Dev + 3, HighLightColor(moPCD.BackColor))


        moPCD.LineStyle = nOldLineStyle
        moPCD.LineWidth = nOldLineWidth
        moPCD.DrawMode = nOldDrawMode

    End Sub

    ''' <summary>
    ''' Applies only the visual fields and ShowAcrossTimeframes from the default settings bytes; the
    ''' period, compression, exchange, tag and point are left as they were.
    ''' </summary>
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)

        Dim oDefaults As New CDrawSettingsTarget

        oDefaults.LoadFromBinary(abySettings)

        With moSettings
            .lColor = oDefaults.lColor
            .lLineStyle = oDefaults.lLineStyle
            .lLineWidth = oDefaults.lLineWidth
            .bShowAcrossTimeframes = oDefaults.bShowAcrossTimeframes
        End With

    End Sub

    ''' <summary>
    ''' Zero means no hit, so converting a value to Boolean gives False only for enuSelectNone.
    ''' enuselectpoint2 is returned only for an unplaced target, and every hit on a placed one is
    ''' enuSelectAll.
    ''' </summary>
    Private Enum enuSelect
        enuSelectNone = 0
        enuSelectPoint1 = 1
        enuselectpoint2 = 2
        enuSelectAll = 3
    End Enum

    ''' <summary>
    ''' Hit-tests a device-pixel position against the target, in order: the unplaced case, the
    ''' viewport bounds, the centre box (when bBoxes is True), the cross arms, and then the circle.
    ''' </summary>
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect
        Dim fX_Dev As Single
        Dim fY_Dev As Single
        Dim l As Single, r As Single, t As Single, b As Single

        DoSelection = enuSelect.enuSelectNone

        'Target is not drawn
        If Not mbRealLine Then DoSelection = enuSelect.enuselectpoint2 : Exit Function

        fX_Dev = moPCD.XUserToDev(mfX1, mlScale)
        fY_Dev = moPCD.YUserToDev(mfY1, mlScale)

        'Clicked inside the viewport?
        l = fOri_X
        t = fOri_Y
        r = fOri_X + fWidth
        b = fOri_Y + fHeight
        ' Using Min and Max accepts a negative width or height; for example, fOri_X = 100 with
        ' fWidth = -50 accepts X from 50 to 100.
        If x < Math.Min(l, r) Then Exit Function
        If x > Math.Max(l, r) Then Exit Function
        If y < Math.Min(t, b) Then Exit Function
        If y > Math.Max(t, b) Then Exit Function

        If bBoxes Then
            'point 1
            If Math.Abs(x - fX_Dev) <= 3 And Math.Abs(y - fY_Dev) <= 3 Then DoSelection = enuSelect.enuSelectAll : Exit Function
        End If

        ' Each arm extends mfLen pixels on each side of the centre and accepts positions within 4
        ' pixels of it.
        If PointOnSegment(x, y, fX_Dev - mfLen, fY_Dev, fX_Dev + mfLen, fY_Dev, 4) OrElse PointOnSegment(x, y, fX_Dev, fY_Dev - mfLen, fX_Dev, fY_Dev + mfLen, 4) Then DoSelection = enuSelect.enuSelectAll : Exit Function
        ' The circle's bounding box is mfRadius pixels around the centre, with the same 4-pixel
        ' tolerance.
        If PointOnArc(x, y, fX_Dev - mfRadius, fY_Dev - mfRadius, fX_Dev + mfRadius, fY_Dev + mfRadius, 4) Then DoSelection = enuSelect.enuSelectAll : Exit Function


    End Function

    ''' <summary>
    ''' Returns the target's only point as a one-element array (upper bound 0) in chart units.
    ''' </summary>
    Private Function GraphPoints() As System.Drawing.PointF()
        Dim oPointsArray(0) As PointF

        oPointsArray(0) = New PointF(mfX1, mfY1)

        GraphPoints = oPointsArray
    End Function

#End Region

    ''' <summary>
    ''' The settings object exists from construction on, so SetSettings and SetProperties can run
    ''' before Initialize.
    ''' </summary>
    Public Sub New()
        moSettings = New CDrawSettingsTarget
    End Sub

End Class
