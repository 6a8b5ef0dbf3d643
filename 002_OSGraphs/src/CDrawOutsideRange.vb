' Implements a chart drawing made of a box between two corner points, with two solid range lines
' inside it and dashed guide lines through the middle of each zone between a box edge and its
' range line. A first left click on a new drawing puts both corners on the click point, MouseMove
' then drags the bottom-right corner to size the box, and MouseUp fixes the range lines, rounds
' the x positions and reports the change through GraphChange. Later clicks are hit-tested by
' DoSelection to move one corner, one range line or the whole shape. While a drag is open, Draw
' and DrawSelection paint in the Not draw mode, so the paired calls in MouseMove and MouseUp
' replace the old outline with the new one. Live coordinates sit in the mf fields in user units;
' GetSettings, SetSettings and Initialize move them to and from the dates and prices kept in
' CDrawSettingsOutsideRange, and IsOutdated tests or clips that stored form against a visible
' range.
Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
Imports EldeLin
Imports Microsoft.VisualBasic
Imports OSUtility

<ComClass("689A2DAF-210E-4782-AC29-C2C010E1450D", "0A8AC8D2-6DD5-4FD8-8247-F196A76FDC5D")> _
Public Class CDrawOutsideRange
    Inherits CGraphBase

#Region " Classes Variables "

    ''' <summary>
    ''' Which part of the shape a click hit; DoSelection returns it, and MouseMove uses it to decide
    ''' which coordinates a drag changes.
    ''' </summary>
    Private Enum enuSelect As Integer
        enuSelectNone = 0
        enuSelectPointTopLeft = 1
        enuSelectPointBottomRight = 2
        enuSelectPointRange1 = 3
        enuSelectPointRange2 = 4
        enuSelectAll = 5
    End Enum

    ''' <summary>
    ''' Picture that does all painting, coordinate conversion and change notification; Initialize
    ''' sets it, and most members exit early while it or moDP is Nothing.
    ''' </summary>
    Private moPCD As EldeLin.IOTPicture
    ''' <summary>
    ''' Hit target captured on the left-button press; MouseUp resets it to enuSelectNone.
    ''' </summary>
    Private mnSelect As enuSelect
    Private mbSelected As Boolean
    ''' <summary>
    ''' False until the shape has been placed by a first click or restored from settings with both
    ''' dates set; while False, DoSelection treats every click as a grab of the bottom-right corner.
    ''' </summary>
    Private mbRealLine As Boolean
    ''' <summary>
    ''' True only between a left press on the shape and MouseUp; it selects the Not draw mode and
    ''' gates MouseMove and MouseUp.
    ''' </summary>
    Private mbMouseIn As Boolean

    ''' <summary>
    ''' Created in New and never replaced, so members use it without a Nothing check; it holds
    ''' colour, style, timeframe, tag and the saved dates and prices.
    ''' </summary>
    Private moSettings As CDrawSettingsOutsideRange

    ''' <summary>
    ''' Corners and range lines in user units: x values are positions converted to and from dates
    ''' with ConvertTBOToDate and ConvertDateToTBO, and y values are prices. When mfY1 is above
    ''' mfY2, the drag limits in MouseMove keep mfY2 &lt; mfYR2 &lt; mfYR1 &lt; mfY1.
    ''' </summary>
    Private mfX1 As Single
    Private mfX2 As Single
    Private mfY1 As Single
    Private mfY2 As Single
    Private mfYR1 As Single
    Private mfYR2 As Single

    ''' <summary>
    ''' Snapshot taken on each left press; MouseUp compares against it so GraphChange is raised only
    ''' when something actually moved.
    ''' </summary>
    Private mfX1Orig As Single
    Private mfX2Orig As Single
    Private mfY1Orig As Single
    Private mfY2Orig As Single
    Private mfYR1Orig As Single
    Private mfYR2Orig As Single

    ''' <summary>
    ''' Last pointer position in user units; each MouseMove applies the difference from it and then
    ''' overwrites it.
    ''' </summary>
    Private mfX As Single ' For Move
    Private mfY As Single ' For Move

    ''' <summary>
    ''' Layout from the last Draw or MouseDown, reused when MouseMove and MouseUp redraw on their
    ''' own.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single
    Private mfMinHeight As Single

    ''' <summary>
    ''' False until the range lines are fixed by the first MouseUp or set through SetProperties;
    ''' while False, Draw derives mfYR1 and mfYR2 from the box on every call, overwriting any stored
    ''' values.
    ''' </summary>
    Private mbInit As Boolean

#End Region

#Region " Public Methods "

    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)

        Const sPROCEDURE As String = "CDrawOutsideRange.Draw"

        Dim e As String = String.Empty
        Try
            Dim nOldDrawMode As EldeLin.enuPCDDrawMode
            Dim nOldStyle As EldeLin.enuLineStyle
            Dim fX(10) As Single
            Dim fY(10) As Single
            Dim dDate As Date
            Dim fTextHeight As Single

            ' Nothing is painted without a picture, a data provider and at least one record.
            If moPCD Is Nothing = True Or moDP Is Nothing = True Then Exit Sub
            If moDP.NumRec = 0 Then Exit Sub

            ' Kept so that the mouse handlers can repeat the same Draw call later.
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            ' Handles are painted first, in device units, by DrawSelection.
            If mbSelected Then DrawSelection()

            nOldDrawMode = moPCD.DrawMode
            nOldStyle = moSettings.nStyle

            ' The Not mode during a drag lets the first Draw in MouseMove and MouseUp repaint over
            ' the outline drawn before the coordinates changed.
            moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawNot, enuPCDDrawMode.enuDrawCopyPen), EldeLin.enuPCDDrawMode)

            moPCD.DrawScale = mlScale
            moPCD.ForeColor = moSettings.nColor
            moPCD.LineStyle = nOldStyle
            moPCD.LineWidth = moSettings.nWidth


            ' The label sits at the second corner: the date of mfX2, plus the time for intraday
            ' periods, and then mfY2 rounded to two decimals. The lines are offset from mfY2 by
            ' 0.5, 1.5 and 2.5 text heights.
            If mbMouseIn AndAlso moSettings.GraphType = enuGraphType.enuGraphTypeOutsideRange OrElse moSettings.GraphType = enuGraphType.enuGraphTypeOutsideRange Then
                dDate = moDP.TradePeriodPC.ConvertTBOToDate(CInt(mfX2))
                ' The text height is converted as the difference of two converted positions, so
                ' its sign follows the axis direction. For example, if YDevToUser gives 98.6 for
                ' 14 and 100 for 0, fTextHeight is -1.4, and adding it moves each label line the
                ' way device y grows.
                fTextHeight = moPCD.YDevToUser(moPCD.TextHeight("A"), mlScale) - moPCD.YDevToUser(0, mlScale)
                If moDP.Period.Intraday Then
                    moPCD.Text(dDate.ToShortDateString, mfX2, mfY2 + fTextHeight / 2, 0, 0, moSettings.nColor, Nothing, enuTextFormat.enuTextFormatHCenter)
                    moPCD.Text(dDate.ToLongTimeString, mfX2, mfY2 + 1.5F * fTextHeight, 0, 0, moSettings.nColor, Nothing, enuTextFormat.enuTextFormatHCenter)
                    moPCD.Text(Math.Round(mfY2, 2).ToString, mfX2, mfY2 + 2.5F * fTextHeight, 0, 0, moSettings.nColor, Nothing, enuTextFormat.enuTextFormatHCenter)
                Else
                    moPCD.Text(dDate.ToShortDateString, mfX2, mfY2 + fTextHeight / 2, 0, 0, moSettings.nColor, Nothing, enuTextFormat.enuTextFormatHCenter)
                    moPCD.Text(Math.Round(mfY2, 2).ToString, mfX2, mfY2 + 1.5F * fTextHeight, 0, 0, moSettings.nColor, Nothing, enuTextFormat.enuTextFormatHCenter)
                End If
            End If


            ' A shape with both corners on one point, as right after the first click, gets only
            ' its label; scale and mode are reset before leaving.
            If mfX1 = mfX2 And mfY1 = mfY2 Then
                moPCD.DrawScale = 0
                moPCD.DrawMode = nOldDrawMode
                Exit Sub
            End If


            ' Five points close the rectangle (point 4 repeats point 0), so the loop can draw the
            ' four edges from consecutive pairs.
            fX(0) = mfX1 : fY(0) = mfY1
            fX(1) = mfX2 : fY(1) = mfY1
            fX(2) = mfX2 : fY(2) = mfY2
            fX(3) = mfX1 : fY(3) = mfY2
            fX(4) = mfX1 : fY(4) = mfY1

            For X As Integer = 0 To 3
                moPCD.LineIntoMargin(0, fX(X), fY(X), fX(X + 1), fY(X + 1), moSettings.nColor)
            Next X


            ' Each range line starts 45% of the box height in from its own edge, leaving a 10%
            ' band between them. For example, with Y1 = 110 and Y2 = 100, YR1 = 105.5 and YR2 =
            ' 104.5.
            If mbInit = False Then
                mfYR1 = CSng(mfY1 - (Math.Abs(mfY1 - mfY2) * 0.45))
                mfYR2 = CSng(mfY2 + (Math.Abs(mfY1 - mfY2) * 0.45))
            End If

            moPCD.LineIntoMargin(0, mfX1, mfYR1, mfX2, mfYR1, moSettings.nColor)
            moPCD.LineIntoMargin(0, mfX1, mfYR2, mfX2, mfYR2, moSettings.nColor)

            ' Every line drawn after this point in the call is dashed.
            moPCD.LineStyle = enuLineStyle.enuLineStyleDash

            ' Horizontal guide halfway between mfY1 and mfYR1, with a vertical guide at the x
            ' midpoint spanning that zone, then the same pair for the lower zone. For example,
            ' with X1 = 10, X2 = 20, Y1 = 110 and YR1 = 105.5, the horizontal guide is at 107.75
            ' and the vertical one at x = 15.
            moPCD.LineIntoMargin(0, mfX1, (mfY1 + mfYR1) / 2, mfX2, (mfY1 + mfYR1) / 2, moSettings.nColor)
            moPCD.LineIntoMargin(0, (mfX1 + mfX2) / 2, mfY1, (mfX1 + mfX2) / 2, mfYR1, moSettings.nColor)
            moPCD.LineIntoMargin(0, mfX1, (mfY2 + mfYR2) / 2, mfX2, (mfY2 + mfYR2) / 2, moSettings.nColor)
            moPCD.LineIntoMargin(0, (mfX1 + mfX2) / 2, mfYR2, (mfX1 + mfX2) / 2, mfY2, moSettings.nColor)

            moPCD.DrawScale = 0
            moPCD.DrawMode = nOldDrawMode

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            ' Only exceptions accepted by the filter reach this handler, with e holding the native
            ' details it collected; the error is logged and not rethrown.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Sub

    ''' <summary>
    ''' Maps a property id to the matching setting or coordinate. X positions are returned as dates,
    ''' and ids not listed return 0.
    ''' </summary>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object

        Const sPROCEDURE As String = "CDrawOutsideRange.GetProperties"

        Dim e As String = String.Empty
        Try

            Select Case CType(nPropId, enuChartDrawProperty)
                Case enuChartDrawProperty.enuLineStyle
                    GetProperties = moSettings.nStyle
                Case enuChartDrawProperty.enuLineWidth
                    GetProperties = moSettings.nWidth
                Case enuChartDrawProperty.enuColor
                    GetProperties = moSettings.nColor
                ' enudX1 and enudY1 return the dates of mfX1 and mfX2 respectively, and both fall
                ' back to Now when no data provider is attached.
                Case enuChartDrawProperty.enudX1
                    If Not (moDP Is Nothing) Then
                        GetProperties = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else : GetProperties = Now
                    End If
                Case enuChartDrawProperty.enudY1
                    If Not (moDP Is Nothing) Then
                        GetProperties = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else : GetProperties = Now
                    End If
                Case enuChartDrawProperty.enufY1
                    GetProperties = mfY1
                Case enuChartDrawProperty.enufY2
                    GetProperties = mfY2
                Case enuChartDrawProperty.enufYR1
                    GetProperties = mfYR1
                Case enuChartDrawProperty.enufYR2
                    GetProperties = mfYR2
                Case enuChartDrawProperty.enulTag
                    GetProperties = moSettings.lTag
                Case enuChartDrawProperty.enuGraphType
                    GetProperties = moSettings.GraphType
                Case enuChartDrawProperty.enuChartZone
                    GetProperties = moSettings.nChartZone
                Case enuChartDrawProperty.enuPeriod
                    GetProperties = moSettings.nPeriod
                Case enuChartDrawProperty.enuComp
                    GetProperties = moSettings.nCompression
                Case enuChartDrawProperty.enuExchange
                    GetProperties = moSettings.sTPExchange
                Case enuChartDrawProperty.enuShowAcrossTimeframes
                    GetProperties = moSettings.bShowAcrossTimeframes
                ' The 18 grid points built by GraphPoints, in user units.
                Case enuChartDrawProperty.enuPatternPoints
                    GetProperties = GraphPoints()
                Case Else
                    GetProperties = 0
            End Select

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            ' When an exception is logged here, the function returns Nothing.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Function

    ''' <summary>
    ''' Serialises the drawing after copying the live coordinates into moSettings; an empty drawing
    ''' gives Nothing.
    ''' </summary>
    Public Overrides Function GetSettings() As Byte()

        Const sPROCEDURE As String = "CDrawOutsideRange.GetSettings"

        Dim e As String = String.Empty
        Try

            If Me.IsEmpty Then
                GetSettings = Nothing
                Exit Function
            End If

            If moDP IsNot Nothing Then

                ' Dates are rewritten only while the provider shows the periodicity and
                ' compression stored with the drawing. In any other timeframe, the previously
                ' saved dates are kept, while the prices are still updated.
                If moDP.Periodicity = moSettings.nPeriod AndAlso moDP.Compression = moSettings.nCompression Then
                    moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX2 = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                End If

                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2
                moSettings.fYR1 = mfYR1
                moSettings.fYR2 = mfYR2
            End If

            ' CByte of True is non-zero, and SetSettings tests only for non-zero when reading it
            ' back.
            moSettings.nRealLine = CByte(mbRealLine)

            GetSettings = moSettings.WriteToBinary

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Function

    Public Overrides Function GetTag() As Object

        Const sPROCEDURE As String = "CDrawOutsideRange.GetTag"

        Dim e As String = String.Empty
        Try

            GetTag = moSettings.lTag

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Function

    ''' <summary>
    ''' Binds the picture and data provider, then either prepares a new drawing or converts a
    ''' restored one back to user units.
    ''' </summary>
    Public Overrides Sub Initialize(ByVal oPicture As EldeLin.IOTPicture, ByVal oGraphManager As EldeLin.IOTGraphManager, ByVal oDP As COTDPBase)

        Const sPROCEDURE As String = "CDrawOutsideRange.Initialize"

        Dim e As String = String.Empty
        Dim v As Object = Nothing
        Try

            moDP = oDP
            moPCD = oPicture
            ' Without a provider, only the references are stored and no settings are touched.
            If moDP Is Nothing Then Exit Sub

            ' New drawing: it takes style defaults from the picture if there are any, otherwise
            ' the palette's graph-line colour. It is then stamped with the provider's timeframe
            ' and exchange, which later date conversions use.
            If mbRealLine = False Then

                If moPCD.GetDefaultSettings(moSettings.GraphType, v) Then
                    Dim bySettings() As Byte = CType(v, Byte())
                    SetDefaultSettings(bySettings)
                    v = bySettings
                Else : moSettings.nColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
                End If

                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
            Else
                ' A restored drawing needs both dates to differ from the zero OLE date; otherwise
                ' it is treated as not yet placed, so the next click starts it afresh.
                If (moSettings.dX1 <> Date.FromOADate(0)) And (moSettings.dX2 <> Date.FromOADate(0)) Then
                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                    mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                    mfY1 = moSettings.fY1
                    mfY2 = moSettings.fY2
                    mfYR1 = moSettings.fYR1
                    mfYR2 = moSettings.fYR2
                Else : mbRealLine = False
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Sub

    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get

            Const sPROCEDURE As String = "CDrawOutsideRange.IsEmpty"

            Dim e As String = String.Empty
            Try

                ' True only with a provider attached, while unselected, and when an x position is
                ' at or below 0 or both corners coincide. For example, mfX1 = 0 makes the drawing
                ' empty; with moDP Nothing, it is never empty.
                IsEmpty = (moDP IsNot Nothing) And (mbSelected = False) And (mfX1 <= 0 Or mfX2 <= 0 Or (mfX1 = mfX2 And mfY1 = mfY2))

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try

        End Get
    End Property


    ''' <summary>
    ''' Hit-tests a press, starts a drag for the left button, and returns and sets Selected to
    ''' whether the shape was hit.
    ''' </summary>
    Public Overrides Function MouseDown(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Const sPROCEDURE As String = "CDrawOutsideRange.MouseDown"

        Dim e As String = String.Empty
        Try
            Dim nSelect As enuSelect

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If moPCD Is Nothing = True Or moDP Is Nothing = True Then Exit Function

            ' A press arriving while a drag is still open finishes that drag through MouseUp
            ' first, so its rounding and change notification still run.
            If mbMouseIn = True Then
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            ' The hit test uses the coordinates from before this press.
            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)

            If (nButton And enuMouseButtons.enuLeftButton) <> 0 Then

                mfX1Orig = mfX1
                mfX2Orig = mfX2
                mfY1Orig = mfY1
                mfY2Orig = mfY2
                mfYR1Orig = mfYR1
                mfYR2Orig = mfYR2

                mnSelect = nSelect
                mbMouseIn = mnSelect <> enuSelect.enuSelectNone
                ' The press point in user units becomes the drag anchor for MouseMove.
                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)
                ' On a new drawing, both corners go to the press point. Because DoSelection
                ' returned enuSelectPointBottomRight, the following drag sizes the box from here.
                If mbRealLine = False Then
                    mbRealLine = True
                    mfX1 = mfX
                    mfX2 = mfX
                    mfY1 = mfY
                    mfY2 = mfY
                End If
            End If

            ' Selection follows the hit for any button; the Selected setter repaints the handles
            ' only when the state changes.
            MouseDown = (nSelect <> enuSelect.enuSelectNone)
            Selected = (nSelect <> enuSelect.enuSelectNone)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Function

    ''' <summary>
    ''' Applies one drag step to the part chosen at MouseDown, repainting over the old outline
    ''' before and drawing the new one after.
    ''' </summary>
    Public Overrides Function MouseMove(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Const sPROCEDURE As String = "CDrawOutsideRange.MouseMove"

        Dim e As String = String.Empty
        Try
            Dim dX As Single, dY As Single
            Dim fMinHeight As Single

            If mbMouseIn = False Or moPCD Is Nothing = True Or moDP Is Nothing = True Then Exit Function
            MouseMove = True

            ' Repaints over the outline at its current coordinates before anything changes.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            ' The price magnet applies only to corner drags; range-line and whole-shape moves use
            ' the raw pointer position.
            Dim bSnap As Boolean = (moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPointTopLeft Or mnSelect = enuSelect.enuSelectPointBottomRight))
            moPCD.PointDevToUser(fX, fY, dX, dY, bSnap, mlScale)
            ' Minimum gap: 10 device pixels expressed in user units.
            fMinHeight = CSng(Math.Abs(moPCD.YDevToUser(10, mlScale) - moPCD.YDevToUser(0, mlScale)))

            Select Case mnSelect

                Case enuSelect.enuSelectPointTopLeft

                    ' A rejected step redraws the old shape to restore it and leaves mfX and mfY
                    ' unchanged, so the next step is measured from the same anchor.
                    If mfYR1 + (dY - mfY) < mfYR2 + fMinHeight Then Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0) : Exit Function

                    mfX1 = dX
                    mfY1 = dY

                    ' A corner drag moves its range line by the same y change, so the band between
                    ' edge and line keeps its height. For example, Y1 = 110 and YR1 = 105.5
                    ' dragged up by 2 become 112 and 107.5.
                    mfYR1 = CSng(mfYR1 + (dY - mfY))

                Case enuSelect.enuSelectPointBottomRight

                    If mfYR2 + (dY - mfY) >= mfYR1 - fMinHeight Then Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0) : Exit Function

                    mfX2 = dX
                    mfY2 = dY

                    mfYR2 = CSng(mfYR2 + (dY - mfY))

                Case enuSelect.enuSelectPointRange1
                    If dY > mfY1 - fMinHeight Then Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0) : Exit Function
                    If dY < mfYR2 + fMinHeight Then Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0) : Exit Function

                    mfYR1 = dY

                Case enuSelect.enuSelectPointRange2
                    If dY < mfY2 + fMinHeight Then Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0) : Exit Function
                    If dY > mfYR1 - fMinHeight Then Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0) : Exit Function

                    mfYR2 = dY

                ' A whole-shape move shifts all six values by the pointer delta.
                Case enuSelect.enuSelectAll
                    mfX1 = CSng(mfX1 + (dX - mfX))
                    mfY1 = CSng(mfY1 + (dY - mfY))
                    mfX2 = CSng(mfX2 + (dX - mfX))
                    mfY2 = CSng(mfY2 + (dY - mfY))
                    mfYR1 = CSng(mfYR1 + (dY - mfY))
                    mfYR2 = CSng(mfYR2 + (dY - mfY))
            End Select

            mfX = dX
            mfY = dY

            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Function

    ''' <summary>
    ''' Ends a drag: it fixes the range lines on the first release, rounds x, repaints and reports
    ''' any change.
    ''' </summary>
    Public Overrides Function MouseUp(ByVal nButton As EldeLin.enuMouseButtons, ByVal nShift As EldeLin.enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Const sPROCEDURE As String = "CDrawOutsideRange.MouseUp"

        Dim e As String = String.Empty
        Try

            If mbMouseIn = False Or moPCD Is Nothing = True Or moDP Is Nothing = True Then Exit Function

            ' The first release after creation fixes the range lines from the final box; setting
            ' mbInit stops Draw from deriving them again.
            If mbInit = False Then
                mfYR1 = CSng(mfY1 - (Math.Abs(mfY1 - mfY2) * 0.45))
                mfYR2 = CSng(mfY2 + (Math.Abs(mfY1 - mfY2) * 0.45))
                mbInit = True
            End If


            ' This call still runs in Not mode because mbMouseIn is True; clearing the flag before
            ' the second call makes that one paint in copy mode. Swapping these steps would leave
            ' the outline in the wrong state.
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            mbMouseIn = False

            ' X positions snap to whole values using Math.Round's round-half-to-even rule: 12.4
            ' becomes 12, 12.5 becomes 12 and 13.5 becomes 14.
            mfX1 = CSng(Math.Round(mfX1))
            mfX2 = CSng(Math.Round(mfX2))


            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            mnSelect = enuSelect.enuSelectNone

            ' GraphChange fires only if any of the six values, after rounding, differs from the
            ' snapshot taken at MouseDown.
            If Not ((mfX1Orig = mfX1 And mfX2Orig = mfX2 And mfY1Orig = mfY1 And mfY2Orig = mfY2) And (mfYR1Orig = mfYR1 And mfYR2Orig = mfYR2)) Then
                moPCD.GraphChange(Me)
            End If

            MouseUp = True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Function

    Public Overrides ReadOnly Property Name() As String
        Get

            Const sPROCEDURE As String = "CDrawOutsideRange.Name"

            Dim e As String = String.Empty
            Try

                ' The label is the class name, followed by the provider's symbol when one is
                ' attached.
                Dim sTemp As String = "CDrawOutsideRange: "

                If moDP IsNot Nothing Then sTemp &= moDP.Symbol

                Name = sTemp

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try

        End Get
    End Property

    Public Overrides Property Selected() As Boolean
        Get

            Const sPROCEDURE As String = "CDrawOutsideRange.Selected"

            Dim e As String = String.Empty
            Try

                Selected = mbSelected

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            ' Handles are repainted only when the selection state actually changes.
            Dim bRedraw As Boolean = (mbSelected <> Value)

            mbSelected = Value

            If bRedraw Then DrawSelection()
        End Set
    End Property

    ''' <summary>
    ''' Writes a property by id. X positions arrive as dates and are converted with the stored
    ''' timeframe; ids not listed are ignored.
    ''' </summary>
    Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal Value As Object)

        Const sPROCEDURE As String = "CDrawOutsideRange.SetProperties"

        Dim e As String = String.Empty
        Dim bRefresh As Boolean
        Try

            Select Case CType(nPropId, enuChartDrawProperty)
                Case enuChartDrawProperty.enuLineStyle
                    moSettings.nStyle = CType(Value, EldeLin.enuLineStyle)
                Case enuChartDrawProperty.enuLineWidth
                    moSettings.nWidth = CShort(Value)
                Case enuChartDrawProperty.enuColor
                    moSettings.nColor = CInt(Value)
                Case enuChartDrawProperty.enudX1
                    If Not (moDP Is Nothing) Then
                        mfX1 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                    End If
                ' enudY1 writes the second x position mfX2, mirroring GetProperties.
                Case enuChartDrawProperty.enudY1
                    If Not (moDP Is Nothing) Then
                        mfX2 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                    End If
                Case enuChartDrawProperty.enufY1
                    mfY1 = CSng(Value)
                Case enuChartDrawProperty.enufY2
                    mfY2 = CSng(Value)
                Case enuChartDrawProperty.enufYR1
                    mfYR1 = CSng(Value)
                    ' Setting either range line marks the lines as fixed, so Draw stops
                    ' recomputing them.
                    mbInit = True
                Case enuChartDrawProperty.enufYR2
                    mfYR2 = CSng(Value)
                    mbInit = True
                Case enuChartDrawProperty.enulTag
                    moSettings.lTag = CInt(Value)
                Case enuChartDrawProperty.enuGraphType
                    moSettings.GraphType = CType(Value, EldeLin.enuGraphType)
                Case enuChartDrawProperty.enuChartZone
                    moSettings.nChartZone = CType(Value, EldeLin.enuPCDChartZone)
                Case enuChartDrawProperty.enuPeriod
                    moSettings.nPeriod = CType(Value, EldeLin.enuPeriodicity)
                Case enuChartDrawProperty.enuComp
                    moSettings.nCompression = CShort(Value)
                Case enuChartDrawProperty.enuExchange
                    moSettings.sTPExchange = CStr(Value)
                Case enuChartDrawProperty.enuShowAcrossTimeframes
                    moSettings.bShowAcrossTimeframes = CBool(Value)
                    ' Among these ids, only this one triggers GraphChange, because it changes how
                    ' the stored dates map to positions.
                    bRefresh = True
                Case enuChartDrawProperty.enuOutsideRangeRT
                    mbRealLine = CBool(Value)
                ' Accepted with no effect; the points are only readable.
                Case enuChartDrawProperty.enuPatternPoints
            End Select

            If bRefresh And Not moPCD Is Nothing Then
                moPCD.GraphChange(Me)
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the serialised settings and, when they describe a placed drawing, rebuilds the live
    ''' coordinates.
    ''' </summary>
    Public Overrides Sub SetSettings(ByVal oValue() As Byte)

        Const sPROCEDURE As String = "CDrawOutsideRange.SetSettings"

        Dim e As String = String.Empty
        Try
            moSettings.LoadFromBinary(oValue)
            mbRealLine = moSettings.nRealLine <> 0
            ' Coordinates are restored only for a placed drawing, with a provider attached and
            ' both dates set; otherwise the mf fields keep their current values.
            If mbRealLine And moDP IsNot Nothing And (moSettings.dX1 <> Date.FromOADate(0)) And (moSettings.dX2 <> Date.FromOADate(0)) Then
                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, CInt(moSettings.nPeriod), moSettings.nCompression)
                mfY1 = moSettings.fY1
                mfY2 = moSettings.fY2
                mfYR1 = moSettings.fYR1
                mfYR2 = moSettings.fYR2
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Sub

    ''' <summary>
    ''' The tag is stored as an Integer through CInt.
    ''' </summary>
    Public Overrides Sub SetTag(ByVal oValue As Object)

        Const sPROCEDURE As String = "CDrawOutsideRange.SetTag"

        Dim e As String = String.Empty
        Try

            moSettings.lTag = CInt(oValue)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Sub

    Public Overrides ReadOnly Property Type() As EldeLin.enuGraphType
        Get

            Const sPROCEDURE As String = "CDrawOutsideRange.Type"

            Dim e As String = String.Empty
            Try

                ' Always reports the outside-range graph type.
                Type = enuGraphType.enuGraphTypeOutsideRange

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Decides whether the stored drawing lies outside a window of dates and an x/y rectangle. When
    ''' the segment between the saved corners crosses the rectangle, it clips the stored dates and
    ''' prices to the crossing points.
    ''' </summary>
    Public Overrides Function IsOutdated(ByVal oDP As EldeLin.COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean

        Const sPROCEDURE As String = "CDrawOutsideRange.IsOutdated"

        Dim e As String = String.Empty
        Try

            Dim bStartInside As Boolean, bEndInside As Boolean
            Dim p1 As TypePoint, p2 As TypePoint, p3 As TypePoint, p4 As TypePoint
            Dim p5 As TypePoint, p6 As TypePoint
            Dim dTemp As Date

            ' Swaps the dates so that dMinX is never after dMaxX.
            If dMinX > dMaxX Then dTemp = dMinX : dMinX = dMaxX : dMaxX = dTemp
            ' p3 and p4 are the lower and upper corners of the rectangle, whichever way round
            ' fX1/fX2 and fY1/fY2 were given.
            p3.dX = Math.Min(fX1, fX2) : p3.dY = Math.Min(fY1, fY2)
            p4.dX = Math.Max(fX1, fX2) : p4.dY = Math.Max(fY1, fY2)

            With moSettings

                ' A stored date outside the date window makes the drawing outdated at once.
                If (.dX1 < dMinX) Or (.dX1 > dMaxX Or .dX2 < dMinX) Or .dX2 > dMaxX Then
                    IsOutdated = True
                    Exit Function
                End If

                ' A compression of zero or less cannot be converted and is treated as outdated.
                If .nCompression <= 0 Then
                    IsOutdated = True
                    Exit Function
                End If

                ' Across timeframes, dates are converted in the provider's timeframe; otherwise in
                ' the timeframe stored with the drawing.
                If moSettings.bShowAcrossTimeframes Then
                    p1.dX = oDP.ConvertDateToTBO(.dX1, oDP.Periodicity, oDP.Compression)
                    p1.dY = .fY1
                    p2.dX = oDP.ConvertDateToTBO(.dX2, oDP.Periodicity, oDP.Compression)
                    p2.dY = .fY2
                Else
                    p1.dX = oDP.ConvertDateToTBO(.dX1, CType(.nPeriod, enuPeriodicity), .nCompression)
                    p1.dY = .fY1
                    p2.dX = oDP.ConvertDateToTBO(.dX2, CType(.nPeriod, enuPeriodicity), .nCompression)
                    p2.dY = .fY2
                End If

                ' If either saved corner is inside the rectangle, the drawing is kept unchanged.
                bStartInside = PointInRect(p1, p3, p4, True)
                bEndInside = PointInRect(p2, p3, p4, True)

                If bStartInside Or bEndInside Then
                    IsOutdated = False
                    Exit Function
                End If

            End With

            ' With both corners outside, the segment from p2 to p1 is clipped to the rectangle. If
            ' it misses the rectangle, the drawing is outdated only when its stored timeframe
            ' matches the provider's.
            If Not IntersectLineRect(p2, p1, p3, p4, p5, p6) Then
                If moSettings.nPeriod <> oDP.Periodicity OrElse Not (moSettings.nCompression = oDP.Compression) Then
                    IsOutdated = False
                    Exit Function
                End If
                IsOutdated = True
                Exit Function
            End If

            ' The stored dates and prices are replaced by the clipped end points p5 and p6. The
            ' range-line prices are left as they were.
            With moSettings
                If moSettings.bShowAcrossTimeframes Then
                    .dX1 = oDP.ConvertTBOToDate(CInt(p5.dX), oDP.Periodicity, oDP.Compression)
                    .dX2 = oDP.ConvertTBOToDate(CInt(p6.dX), oDP.Periodicity, oDP.Compression)
                Else
                    .dX1 = oDP.ConvertTBOToDate(CInt(p5.dX), CType(.nPeriod, enuPeriodicity), .nCompression)
                    .dX2 = oDP.ConvertTBOToDate(CInt(p6.dX), CType(.nPeriod, enuPeriodicity), .nCompression)
                End If
                .fY1 = CSng(p5.dY)
                .fY2 = CSng(p6.dY)
            End With

            IsOutdated = False

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Function

    ''' <summary>
    ''' Hit-tests without the handle boxes, so only a point inside the box counts for a placed
    ''' drawing. An unplaced drawing reports a hit for any point.
    ''' </summary>
    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Const sPROCEDURE As String = "CDrawOutsideRange.Delete"

        Dim e As String = String.Empty
        Try
            Dim nSelect As enuSelect

            If moPCD Is Nothing = True Or moDP Is Nothing = True Then Exit Function

            nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)
            Delete = (nSelect <> enuSelect.enuSelectNone)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Function

    ''' <summary>
    ''' Shows the shared trend-line settings dialog, titled for this drawing, and returns whether
    ''' the dialog reports that settings changed.
    ''' </summary>
    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean

        Const sPROCEDURE As String = "CDrawOutsideRange.DoSettings"

        Dim e As String = String.Empty
        Try

            Using frm As New frmTrendLineSet

                frm.Initialize(Me, moPCD)
                frm.Text = EldeLin.modLocalize.TL("Outside Range Settings")
                frm.ShowDialog()
                DoSettings = frm.SettingsChanged
            End Using

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), e)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & e, False)
        End Try

    End Function

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Converts the shape to device units and returns the part under the point (x, y), or
    ''' enuSelectNone.
    ''' </summary>
    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect

        DoSelection = enuSelect.enuSelectNone
        ' Before the shape is placed, every click grabs the bottom-right corner, so the first drag
        ' sizes the box.
        If Not mbRealLine Then
            DoSelection = enuSelect.enuSelectPointBottomRight
            Exit Function
        End If

        Dim s1 As TypePoint
        Dim s2 As TypePoint
        Dim fX3 As Single
        Dim fY3 As Single

        Dim fShape_X1 As Single
        Dim fShape_Y1 As Single
        Dim fShape_X2 As Single
        Dim fShape_Y2 As Single

        Dim fShape_YR1 As Single
        Dim fShape_YR2 As Single

        Dim pt As TypePoint

        Dim fMaxX As Single
        Dim fMaxY As Single

        fShape_X1 = moPCD.XUserToDev(CSng(mfX1), mlScale)
        fShape_Y1 = moPCD.YUserToDev(CSng(mfY1), mlScale)

        fShape_X2 = moPCD.XUserToDev(mfX2, mlScale)
        fShape_Y2 = moPCD.YUserToDev(mfY2, mlScale)

        fShape_YR1 = moPCD.YUserToDev(mfYR1, mlScale)
        fShape_YR2 = moPCD.YUserToDev(mfYR2, mlScale)

        s1.dX = fShape_X1
        s1.dY = fShape_Y1

        s2.dX = fShape_X2
        s2.dY = fShape_Y2

        pt.dX = x
        pt.dY = y

        fX3 = fOri_X
        fY3 = fOri_Y

        fMaxX = fOri_X + fWidth
        fMaxY = fOri_Y + fHeight

        ' The point must lie within the plot area given by origin and size; Min and Max make this
        ' work for negative sizes too.
        If (x >= Math.Min(fX3, fMaxX) And x <= Math.Max(fX3, fMaxX)) And (y >= Math.Min(fY3, fMaxY) And y <= Math.Max(fY3, fMaxY)) Then

            ' Handles are checked in a fixed order with a 3-pixel tolerance, and the first match
            ' wins. For example, a corner at (200, 150) and a click at (202, 148) give distances
            ' of 2 and 2, which selects enuSelectPointTopLeft.
            If bBoxes = True Then
                If (Math.Abs(x - fShape_X1) <= 3) And Math.Abs(y - fShape_Y1) <= 3 Then
                    DoSelection = enuSelect.enuSelectPointTopLeft
                    Exit Function
                End If

                If (Math.Abs(x - fShape_X2) <= 3) And Math.Abs(y - fShape_Y2) <= 3 Then
                    DoSelection = enuSelect.enuSelectPointBottomRight
                    Exit Function
                End If

                If (Math.Abs(x - fShape_X2) <= 3) And Math.Abs(y - fShape_YR1) <= 3 Then
                    DoSelection = enuSelect.enuSelectPointRange1
                    Exit Function
                End If

                If (Math.Abs(x - fShape_X2) <= 3) And Math.Abs(y - fShape_YR2) <= 3 Then
                    DoSelection = enuSelect.enuSelectPointRange2
                    Exit Function
                End If
            End If

            ' A point inside the box itself grabs the whole shape; a point anywhere else returns
            ' enuSelectNone.
            If PointInRect(pt, s1, s2, True) Then
                DoSelection = enuSelect.enuSelectAll
                Exit Function
            End If

        End If

    End Function

    ''' <summary>
    ''' Paints the four handles as 6-pixel squares around the first corner, the second corner, and
    ''' the points where the range lines meet the second corner's x. The size matches DoSelection's
    ''' ±3 tolerance. Line style, width and draw mode are restored afterwards.
    ''' </summary>
    Private Sub DrawSelection()

        Dim fShape_X1 As Single
        Dim fShape_Y1 As Single
        Dim fShape_X2 As Single
        Dim fShape_Y2 As Single

        Dim fShape_YR1 As Single
        Dim fShape_YR2 As Single

        Dim nOldDrawMode As EldeLin.enuPCDDrawMode
        Dim nOldLineStyle As EldeLin.enuLineStyle
        Dim nOldLineWidth As Short

        ' The handles are converted to device units here, and DrawScale is set to 0 for the calls
        ' below.
        fShape_X1 = moPCD.XUserToDev(CSng(mfX1), mlScale)
        fShape_Y1 = moPCD.YUserToDev(CSng(mfY1), mlScale)

        fShape_X2 = moPCD.XUserToDev(mfX2, mlScale)
        fShape_Y2 = moPCD.YUserToDev(mfY2, mlScale)

        fShape_YR1 = moPCD.YUserToDev(mfYR1, mlScale)
        fShape_YR2 = moPCD.YUserToDev(mfYR2, mlScale)

        nOldDrawMode = moPCD.DrawMode
        nOldLineStyle = moPCD.LineStyle
        nOldLineWidth = moPCD.LineWidth

        moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawNot, enuPCDDrawMode.enuDrawCopyPen), EldeLin.enuPCDDrawMode)
        moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
        moPCD.LineWidth = 1
        moPCD.ForeColor = moSettings.nColor
        moPCD.DrawScale = 0


        moPCD.LineIntoMargin(enuLineFlags.B, fShape_X1 - 3, fShape_Y1 - 3, fShape_X1 + 3, fShape_Y1 + 3, HighLightColor(moPCD.BackColor))

        moPCD.LineIntoMargin(enuLineFlags.B, fShape_X2 - 3, fShape_Y2 - 3, fShape_X2 + 3, fShape_Y2 + 3, HighLightColor(moPCD.BackColor))
        moPCD.LineIntoMargin(enuLineFlags.B, fShape_X2 - 3, fShape_YR1 - 3, fShape_X2 + 3, fShape_YR1 + 3, HighLightColor(moPCD.BackColor))
        moPCD.LineIntoMargin(enuLineFlags.B, fShape_X2 - 3, fShape_YR2 - 3, fShape_X2 + 3, fShape_YR2 + 3, HighLightColor(moPCD.BackColor))
        moPCD.LineStyle = nOldLineStyle
        moPCD.LineWidth = nOldLineWidth
        moPCD.DrawMode = nOldDrawMode

    End Sub

    ''' <summary>
    ''' Copies only colour, style, width and the across-timeframes flag from the default bytes;
    ''' position and timeframe settings stay as they are.
    ''' </summary>
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)

        Dim oDefSettings As New CDrawSettingsOutsideRange

        oDefSettings.LoadFromBinary(abySettings)
        With moSettings
            .nColor = oDefSettings.nColor
            .nStyle = oDefSettings.nStyle
            .nWidth = oDefSettings.nWidth
            .bShowAcrossTimeframes = oDefSettings.bShowAcrossTimeframes
        End With

    End Sub

    ''' <summary>
    ''' Returns 18 points in user units: a 3-by-3 grid over the upper zone (mfY1 to mfYR1), then one
    ''' over the lower zone (mfYR2 to mfY2). Each grid uses the left edge, x midpoint and right
    ''' edge; for example, X1 = 10 and X2 = 20 give a midpoint x of 15.
    ''' </summary>
    Private Function GraphPoints() As Drawing.PointF()

        Dim fRet(17) As Drawing.PointF

        fRet(0) = New Drawing.PointF(mfX1, mfY1)
        fRet(1) = New Drawing.PointF(mfX1, (mfY1 + mfYR1) / 2)
        fRet(2) = New Drawing.PointF(mfX1, mfYR1)
        fRet(3) = New Drawing.PointF((mfX1 + mfX2) / 2, mfYR1)
        fRet(4) = New Drawing.PointF((mfX1 + mfX2) / 2, (mfY1 + mfYR1) / 2)
        fRet(5) = New Drawing.PointF((mfX1 + mfX2) / 2, mfY1)
        fRet(6) = New Drawing.PointF(mfX2, mfY1)
        fRet(7) = New Drawing.PointF(mfX2, (mfY1 + mfYR1) / 2)
        fRet(8) = New Drawing.PointF(mfX2, mfYR1)

        fRet(9) = New Drawing.PointF(mfX1, mfYR2)
        fRet(10) = New Drawing.PointF(mfX1, (mfYR2 + mfY2) / 2)
        fRet(11) = New Drawing.PointF(mfX1, mfY2)
        fRet(12) = New Drawing.PointF((mfX1 + mfX2) / 2, mfY2)
        fRet(13) = New Drawing.PointF((mfX1 + mfX2) / 2, (mfYR2 + mfY2) / 2)
        fRet(14) = New Drawing.PointF((mfX1 + mfX2) / 2, mfYR2)
        fRet(15) = New Drawing.PointF(mfX2, mfYR2)
        fRet(16) = New Drawing.PointF(mfX2, (mfYR2 + mfY2) / 2)
        fRet(17) = New Drawing.PointF(mfX2, mfY2)

        Return fRet

    End Function

#End Region

    ''' <summary>
    ''' Creates the settings object that every other member uses without checking for Nothing.
    ''' </summary>
    Public Sub New()
        moSettings = New CDrawSettingsOutsideRange
    End Sub

End Class
