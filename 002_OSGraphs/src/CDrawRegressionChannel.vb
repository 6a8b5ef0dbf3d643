Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility

''' <summary>
''' Regression Channel Study
''' </summary>	
<ComClass("6E4D03A8-E27F-45C1-B71B-0FEAE7551F5A", "9709B16A-34B9-4490-B7F3-374FBEFC8856")> _
Public Class CDrawRegressionChannel
    Inherits CGraphBase
    '************************************************************************************
    '* Class Variables
    '************************************************************************************
    Private moPCD As IOTPicture
    ''' <summary>
    ''' This is the element being dragged between MouseDown and MouseUp.
    ''' </summary>
    Private mnSelect As enuSelect
    Private mbSelected As Boolean
    ''' <summary>
    ''' False until the first left click places the channel; while False, the next left click starts
    ''' a new one.
    ''' </summary>
    Private mbRealLine As Boolean
    ''' <summary>
    ''' True during a drag; it switches drawing to the XOR pen.
    ''' </summary>
    Private mbMouseIn As Boolean

    Private moSettings As CDrawSettingsRegressionChannel

    ''' <summary>
    ''' The ends are in user units: X as bar offsets, Y as prices. Draw overwrites Y with the fitted
    ''' prices.
    ''' </summary>
    Private mfX1 As Single
    Private mfX2 As Single
    Private mfY1 As Single
    Private mfY2 As Single
    ''' <summary>
    ''' Band widths from the last draw; both always hold the same value.
    ''' </summary>
    Private mfDHigh As Single
    Private mfDLow As Single
    ''' <summary>
    ''' Coordinates at MouseDown, compared in MouseUp.
    ''' </summary>
    Private mfX1Orig As Single
    Private mfX2Orig As Single
    Private mfY1Orig As Single
    Private mfY2Orig As Single
    ''' <summary>
    ''' The last mouse position in user units, the base for whole-channel moves.
    ''' </summary>
    Private mfX As Single
    Private mfY As Single

    ''' <summary>
    ''' The last drawing area, reused by the redraws in MouseMove and MouseUp.
    ''' </summary>
    Private mfOri_X As Single
    Private mfOri_Y As Single
    Private mfWidth As Single
    Private mfHeight As Single

    ''' <summary>
    ''' DoSelection returns 0 when nothing is hit. CBool treats any hit as True.
    ''' </summary>
    Private Enum enuSelect
        enuSelectNone = 0
        enuSelectPoint1 = 1
        enuSelectPoint2 = 2
        enuSelectAll = 3
    End Enum

    ''' <summary>
    ''' Draws the study from the start record to the end record.
    ''' </summary>
    ''' <param name="fOri_X">The left coordinate of the drawing area.</param>
    ''' <param name="fOri_Y">The top coordinate of the drawing area.</param>
    ''' <param name="fWidth">The width of the drawing area.</param>
    ''' <param name="fHeight">The height of the drawing area.</param>
    ''' <param name="nStartRec">The first record to be drawn.</param>
    ''' <param name="nEndRec">The last record to be drawn</param>
    Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim sErrDesc As String
        sErrDesc = ""

        Try
            ' An empty data provider is rejected because the fit reads prices by record index.
            If moPCD Is Nothing Or moDP Is Nothing OrElse moDP.NumRec = 0 Then Exit Sub

            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            ' Both ends at the same spot means the channel has not been stretched yet, so there is
            ' nothing to fit. Its handles are drawn here, so a freshly placed point still shows them;
            ' otherwise they are drawn at the fitted prices after the lines.
            If mfX1 = mfX2 And mfY1 = mfY2 Then
                If mbSelected Then DrawSelection()
                Exit Sub
            End If

            Dim eDrawModePrev As enuPCDDrawMode
            eDrawModePrev = moPCD.DrawMode

            Dim eLineStylePrev As enuLineStyle
            eLineStylePrev = CType(moSettings.lLineStyle, enuLineStyle)

            ' A drag uses the XOR pen, so drawing the same image twice erases it. MouseMove and
            ' MouseUp rely on this to remove the previous position. Outside a drag the copy pen
            ' draws normally.
            moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)

            moPCD.DrawScale = mlScale
            moPCD.ForeColor = moSettings.lColor
            moPCD.LineStyle = eLineStylePrev
            moPCD.LineWidth = CShort(moSettings.lLineWidth)

            Dim fYVal1 As Single = mfY1
            Dim fYval2 As Single = mfY2
            Dim fHigh As Single = mfDHigh
            Dim fLow As Single = mfDLow

            CalculateRegressionLines(fYVal1, fYval2, fHigh, fLow)

            ' Every draw replaces the stored end prices with the fitted ones. Hit testing,
            ' handles, GetProperties and GetSettings therefore see the regression values, not
            ' where the mouse put the points.
            mfY1 = fYVal1
            mfY2 = fYval2
            mfDHigh = fHigh
            mfDLow = fLow

            moPCD.Line(0, mfX1, fYVal1, mfX2, fYval2, 0, moSettings.lColor)
            ' The lower and upper bands are the centre line shifted down and up by the same width.
            moPCD.Line(0, mfX1, fYVal1 - fLow, mfX2, fYval2 - fLow, 0, moSettings.lColor)
            moPCD.Line(0, mfX1, fYVal1 + fHigh, mfX2, fYval2 + fHigh, 0, moSettings.lColor)

            moPCD.DrawScale = 0
            moPCD.DrawMode = eDrawModePrev

            If mbSelected Then DrawSelection()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns properties of the chart study.
    ''' </summary>
    ''' <param name="nPropId">The identifier of the property to be returned.</param>
    ''' <returns>The property value.</returns>
    Public Overrides Function GetProperties(ByVal nPropId As Short) As Object

        Dim sErrDesc As String
        sErrDesc = ""

        Try
            '/*****************************************************************************/
            '/*  value                                   meaning                          */
            '/*  ------------------------------------    ------------------------------   */
            '/*  ENUM_PCDProperty.enuPCDPropLineStyle    The line style index             */
            '/*  ENUM_PCDProperty.enuPCDPropLnWidth      The line width                   */
            '/*  ENUM_PCDProperty.enuPCDPropColor        The color used to draw the study */
            '/*  ENUM_PCDProperty.enuPCDPropX1           The x1 value                     */
            '/*  ENUM_PCDProperty.enuPCDPropY1           The y1 value                     */
            '/*  ENUM_PCDProperty.enuPCDPropX2           The x2 value                     */
            '/*  ENUM_PCDProperty.enuPCDPropY2           The y2 value                     */
            '/*  ENUM_PCDProperty.enuPCDPropTag          The custom tag value             */
            '/*                                                                           */
            '/*****************************************************************************/

            Select Case nPropId
                Case 100
                    GetProperties = moSettings.lLineStyle
                Case 101
                    GetProperties = moSettings.lLineWidth
                Case 102
                    GetProperties = moSettings.lColor
                Case 103
                    ' Without a data provider the current time is returned.
                    If moDP IsNot Nothing Then
                        GetProperties = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        GetProperties = Now()
                    End If
                Case 104
                    If moDP IsNot Nothing Then
                        GetProperties = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    Else
                        GetProperties = Now()
                    End If
                Case 105
                    ' This is the fitted price from the last draw.
                    GetProperties = mfY1
                Case 106
                    GetProperties = mfY2
                Case 107
                    GetProperties = moSettings.lTag
                Case enuTrendLinesPropId.enuGraphType
                    GetProperties = moSettings.GraphType
                Case enuTrendLinesPropId.enuChartZone
                    GetProperties = moSettings.nChartZone
                Case enuTrendLinesPropId.enuPeriod
                    GetProperties = moSettings.nPeriod
                Case enuTrendLinesPropId.enuCompression
                    GetProperties = moSettings.nCompression
                Case enuTrendLinesPropId.enuTPExchange
                    GetProperties = moSettings.sTPExchange
                Case enuTrendLinesPropId.enuShowAcrossTimeframes
                    GetProperties = moSettings.bShowAcrossTimeframes
                Case 108
                    GetProperties = False
                ' Unknown ids return 0.
                Case Else
                    GetProperties = 0
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the settings of the chart study in a Byte array.
    ''' </summary>
    ''' <returns>The study's settings.</returns>
    Public Overrides Function GetSettings() As Byte()

        Dim sErrDesc As String
        sErrDesc = ""

        Try
            ' An empty study serializes to Nothing.
            If IsEmpty Then
                GetSettings = Nothing
                Exit Function
            End If

            If moDP IsNot Nothing Then
                'Save the settings in per-bar value only if the current daily strip matches the settings' one. Otherwise, we'd
                'overwrite the per-bar settings.
                If moDP.Periodicity = moSettings.nPeriod AndAlso moDP.Compression = moSettings.nCompression Then
                    moSettings.dX1 = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    moSettings.dX2 = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                End If
                moSettings.fY1 = mfY1
                moSettings.fY2 = mfY2
            End If
            ' CByte(True) is 255. SetSettings reads any nonzero byte back as True.
            moSettings.nRealLine = CByte(mbRealLine)
            GetSettings = moSettings.WriteToBinary()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the custom tag assigned to the chart study.
    ''' </summary>
    ''' <returns>The study's custom tag.</returns>
    Public Overrides Function GetTag() As Object

        Dim sErrDesc As String
        sErrDesc = ""

        Try
            GetTag = moSettings.lTag

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Performs initialization tasks.
    ''' </summary>
    ''' <param name="oPicture">The chart where the study is drawn.</param>
    ''' <param name="oGraphManager">The study's manager object.</param>
    ''' <param name="oDP">The underlying data provider.</param>
    Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)

        Dim sErrDesc As String
        sErrDesc = ""

        Try
            moDP = oDP

            ' The picture is kept even without a data provider, but nothing else is set up.
            moPCD = oPicture
            If moDP Is Nothing Then Exit Sub

            ' mbRealLine False means there is no placed channel. The look comes from the picture's
            ' defaults, or else the palette colour. The study is bound to the provider's current
            ' periodicity, compression and exchange.
            If mbRealLine = False Then
                Dim oTemp As Object
                If moPCD.GetDefaultSettings(moSettings.GraphType, oTemp) Then
                    SetDefaultSettings(oTemp)
                Else
                    moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
                End If
                moSettings.nPeriod = moDP.Periodicity
                moSettings.nCompression = moDP.Compression
                moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
            Else
                ' Date.FromOADate(0) marks an unset end. A saved channel with either end unset
                ' falls back to an unplaced one.
                If moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                    mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                    mfY1 = moSettings.fY1
                    mfY2 = moSettings.fY2
                Else
                    mbRealLine = False
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns whether the chart study is empty or not.
    ''' </summary>
    ''' <returns>The empty status of the chart study.</returns>
    Public Overrides ReadOnly Property IsEmpty() As Boolean
        Get
            Dim sErrDesc As String
            sErrDesc = ""

            Try
                ' The study is never empty without a data provider or while selected. Otherwise it
                ' is empty when an end sits at or before bar offset 0, or both ends coincide.
                IsEmpty = (moDP IsNot Nothing) And _
                    (mbSelected = False) And _
                    (mfX1 <= 0 Or mfX2 <= 0 Or (mfX1 = mfX2 And mfY1 = mfY2))

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Returns whether the chart study is outdated or not.
    ''' </summary>
    ''' <param name="oDP">The underlying data provider.</param>
    ''' <param name="dMinX">The minimum time of the chart</param>
    ''' <param name="dMaxX">The maximum time of the chart</param>
    ''' <param name="fX1">The value of the first component of the chart study.</param>
    ''' <param name="fY1">The value of the second component of the chart study.</param>
    ''' <param name="fX2">The value of the third component of the chart study.</param>
    ''' <param name="fY2">The value of the fourth component of the chart study.</param>
    ''' <returns>The outdated status of the chart study.</returns>
    ''' <remarks>
    ''' <para>
    ''' IsOutdated returns True if at least one of the study's components is different
    ''' from the corresponding value passed as argument.
    ''' </para>
    ''' <para>
    ''' These values are used by the client to decide whether or not to draw the chart study
    ''' even if it is not empty. When the client invokes IsOutdated(), it passes the values of
    ''' the current components of the chart study. IsOutdated is implemented in such a way that
    ''' if the passed values are the same values that the chart study is previously initialized 
    ''' with, then IsOutdate must return False.
    ''' </para>
    ''' <para>
    ''' If, for any reason, the study is capable of changing by itself the values of its components, 
    ''' then when IsOutdate is invoked the new values must be compared against the values passed as
    ''' arguments.
    ''' </para>
    ''' </remarks>
    Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean

        Dim sErrDesc As String
        sErrDesc = ""

        Try
            Dim bPoint1Inside As Boolean
            Dim bPoint2Inside As Boolean

            'Get the bounding rectangle passed by the client
            Dim oUpperLeft As TypePoint
            Dim oLowerRight As TypePoint
            Dim oPoint1 As TypePoint
            Dim oPoint2 As TypePoint

            'Order dMinX and dMaxX
            If dMinX > dMaxX Then
                Dim dTemp As Date
                dTemp = dMinX
                dMinX = dMaxX
                dMaxX = dTemp
            End If

            ' The four arguments are treated as the corners of the client's visible rectangle, in
            ' bar offsets and prices.
            oUpperLeft.dX = Math.Min(fX1, fX2)
            oUpperLeft.dY = Math.Min(fY1, fY2)
            oLowerRight.dX = Math.Max(fX1, fX2)
            oLowerRight.dY = Math.Max(fY1, fY2)

            With moSettings
                'Check the settings' dates
                If .dX1 < dMinX Or .dX1 > dMaxX Or _
                   .dX2 < dMinX Or .dX2 > dMaxX Then
                    IsOutdated = True
                    Exit Function
                End If

                ' A zero or negative compression cannot be mapped to bar offsets.
                If .nCompression <= 0 Then
                    IsOutdated = True
                    Exit Function
                End If

                'Get the points at screen coordinates
                If .bShowAcrossTimeframes Then
                    oPoint1.dX = oDP.ConvertDateToTBO(.dX1, oDP.Periodicity, oDP.Compression)
                    oPoint1.dY = .fY1
                    oPoint2.dX = oDP.ConvertDateToTBO(.dX2, oDP.Periodicity, oDP.Compression)
                    oPoint2.dY = .fY2
                Else
                    oPoint1.dX = oDP.ConvertDateToTBO(.dX1, .nPeriod, .nCompression)
                    oPoint1.dY = .fY1
                    oPoint2.dX = oDP.ConvertDateToTBO(.dX2, .nPeriod, .nCompression)
                    oPoint2.dY = .fY2
                End If

                bPoint1Inside = PointInRect(oPoint1, oUpperLeft, oLowerRight, True)
                bPoint2Inside = PointInRect(oPoint2, oUpperLeft, oLowerRight, True)

                ' A study fully off screen counts as outdated only on its own timeframe. On
                ' another timeframe it is kept.
                If Not bPoint1Inside And Not bPoint2Inside Then
                    If moSettings.nPeriod <> CType(oDP, CNSDPBase).Periodicity OrElse _
                        moSettings.nCompression <> CType(oDP, CNSDPBase).Compression Then
                        IsOutdated = False
                    Else
                        IsOutdated = True
                    End If

                    Exit Function
                End If
            End With

            'The trend line is visible.
            'Now let's see if one of the points is off the visible rectangle
            Dim oPoint1Inter As TypePoint
            Dim oPoint2Inter As TypePoint

            ' A segment that misses the rectangle follows the same timeframe rule.
            If IntersectLineRect(oPoint1, oPoint2, oUpperLeft, oLowerRight, oPoint1Inter, oPoint2Inter) = False Then
                If moSettings.nPeriod <> CType(oDP, CNSDPBase).Periodicity OrElse _
                    moSettings.nCompression <> CType(oDP, CNSDPBase).Compression Then
                    IsOutdated = False
                Else
                    IsOutdated = True
                End If

                Exit Function
            End If

            'The trend line is visible. Both end points need to be repositioned on the saved settings
            With moSettings
                ' The saved ends are clipped to the visible part of the segment. Only moSettings
                ' changes; the live mfX1 to mfY2 stay as they are. CInt rounds half to even, so an
                ' intersection at offset 4.5 becomes 4.
                If .bShowAcrossTimeframes Then
                    .dX1 = oDP.ConvertTBOToDate(CInt(oPoint1Inter.dX), oDP.Periodicity, oDP.Compression)
                    .dX2 = oDP.ConvertTBOToDate(CInt(oPoint2Inter.dX), oDP.Periodicity, oDP.Compression)
                Else
                    .dX1 = oDP.ConvertTBOToDate(CInt(oPoint1Inter.dX), .nPeriod, .nCompression)
                    .dX2 = oDP.ConvertTBOToDate(CInt(oPoint2Inter.dX), .nPeriod, .nCompression)
                End If
                .fY1 = oPoint1Inter.dY
                .fY2 = oPoint2Inter.dY
            End With

            'The new settings are set. Static trend line is outdated 
            IsOutdated = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Manages the situation when the mouse button is pressed.
    ''' </summary>
    ''' <param name="nButton">The mouse button that was pressed.</param>
    ''' <param name="nShift">The keyboard modifier keys that were pressed.</param>
    ''' <param name="fX">The x device coordinate of the point where the mouse button was pressed.</param>
    ''' <param name="fY">The y device coordinate of the point where the mouse button was pressed.</param>
    ''' <param name="fOri_X">The origin x device coordinate of the chart.</param>
    ''' <param name="fOri_Y">The origin y device coordinate of the chart.</param>
    ''' <param name="fWidth">The width of the chart.</param>
    ''' <param name="fHeight">The height of the chart.</param>
    ''' <returns>True if the mouse down action was handled by the study.</returns>
    Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, _
       ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, _
       ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sErrDesc As String
        sErrDesc = ""

        Try
            mfOri_X = fOri_X
            mfOri_Y = fOri_Y
            mfWidth = fWidth
            mfHeight = fHeight

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            'Do the selection stuff. See if the study is selected
            'We cannot leverage the existing class data as user might have picked
            'another study in between. We therefore again have to find out which
            'point/segment was picked

            Dim nPoint As enuSelect

            ' A drag left open without a MouseUp is finished first, so its XOR image is erased and
            ' its change is reported.
            If mbMouseIn = True Then
                MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
                mbMouseIn = False
            End If

            ' The hit test runs for every button, but only the left button starts a drag.
            nPoint = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
            If (nButton And enuMouseButtons.enuLeftButton) Then

                ' These start values let MouseUp tell whether anything moved.
                mfX1Orig = mfX1
                mfX2Orig = mfX2
                mfY1Orig = mfY1
                mfY2Orig = mfY2

                'Save the selected element in the local variable
                'so that subsequent mouse functions will know what
                'to do
                mnSelect = nPoint

                ' Any hit converts to True. A left click that hits nothing does not start a drag.
                mbMouseIn = mnSelect

                ' The start point is kept in user units; whole-channel moves are measured from it.
                mfX = moPCD.XDevToUser(fX, mlScale)
                mfY = moPCD.YDevToUser(fY, mlScale)

                'This is an insert if points are not connected yet
                If mbRealLine = False Then
                    mbRealLine = True
                    mfX1 = mfX
                    mfX2 = mfX
                    mfY1 = mfY
                    mfY2 = mfY
                End If
            End If

            ' True for any element hit.
            MouseDown = (nPoint)

            Selected = (nPoint <> enuSelect.enuSelectNone)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Manages the situation when the mouse is moved on the chart.
    ''' </summary>
    ''' <param name="nButton">The mouse button that was pressed.</param>
    ''' <param name="nShift">The keyboard modifier keys that were pressed.</param>
    ''' <param name="fX">The x device coordinate of the point where the mouse button was pressed.</param>
    ''' <param name="fY">The y device coordinate of the point where the mouse button was pressed.</param>
    ''' <param name="fOri_X">The origin x device coordinate of the chart.</param>
    ''' <param name="fOri_Y">The origin y device coordinate of the chart.</param>
    ''' <param name="fWidth">The width of the chart.</param>
    ''' <param name="fHeight">The height of the chart.</param>
    ''' <returns>True if the mouse move action was handled by the study.</returns>
    Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, _
       ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, _
       ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sErrDesc As String

        sErrDesc = ""

        Try
            If mbMouseIn And Not moPCD Is Nothing And Not moDP Is Nothing Then

                MouseMove = True

                '-- erase the study
                Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

                Dim fX1 As Single
                Dim fY1 As Single

                Dim bPriceMgnt As Boolean

                ' The price magnet snaps only when one end is dragged, not when the whole channel
                ' moves.
                bPriceMgnt = moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuSelectPoint2)

                moPCD.PointDevToUser(fX, fY, fX1, fY1, bPriceMgnt, mlScale)

                'Move the selected point/segment to the specified location
                Select Case mnSelect
                    Case enuSelect.enuSelectPoint1
                        mfX1 = fX1
                        mfY1 = fY1
                    Case enuSelect.enuSelectPoint2
                        mfX2 = fX1
                        mfY2 = fY1
                    ' A whole move adds the step since the previous mouse event.
                    Case enuSelect.enuSelectAll
                        mfX1 = mfX1 + (fX1 - mfX)
                        mfY1 = mfY1 + (fY1 - mfY)
                        mfX2 = mfX2 + (fX1 - mfX)
                        mfY2 = mfY2 + (fY1 - mfY)
                    Case Else
                End Select

                ' The reference point is reset so the same step is not added twice.
                mfX = fX1
                mfY = fY1

                '-- draw the study
                Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Manages the situation when the mouse button is released.
    ''' </summary>
    ''' <param name="nButton">The mouse button that was pressed.</param>
    ''' <param name="nShift">The keyboard modifier keys that were pressed.</param>
    ''' <param name="fX">The x device coordinate of the point where the mouse button was pressed.</param>
    ''' <param name="fY">The y device coordinate of the point where the mouse button was pressed.</param>
    ''' <param name="fOri_X">The origin x device coordinate of the chart.</param>
    ''' <param name="fOri_Y">The origin y device coordinate of the chart.</param>
    ''' <param name="fWidth">The width of the chart.</param>
    ''' <param name="fHeight">The height of the chart.</param>
    ''' <returns>True if the mouse up action was handled by the study.</returns>
    Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, _
       ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, _
       ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sErrDesc As String
        sErrDesc = ""

        Try
            If Not mbMouseIn Or _
                moPCD Is Nothing Or _
                moDP Is Nothing Then
                Exit Function
            End If

            '-- yes, erase the study
            Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            mbMouseIn = False

            'Round x coordinates to whole TBO values
            mfX1 = Math.Round(mfX1)
            mfX2 = Math.Round(mfX2)

            '-- draw the study
            Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

            mnSelect = enuSelect.enuSelectNone

            ' The chart is notified only when a coordinate differs from its value at MouseDown.
            If mfX1Orig <> mfX1 Or _
               mfX2Orig <> mfX2 Or _
               mfY1Orig <> mfY1 Or _
               mfY2Orig <> mfY2 Then
                moPCD.GraphChange(Me)
            End If

            MouseUp = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the name of the study.
    ''' </summary>
    ''' <returns>The study's name</returns>
    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sErrDesc As String
            sErrDesc = ""

            Try
                Dim sRet As String
                sRet = "CDrawRegressionChannel: "

                If moDP IsNot Nothing Then
                    sRet = sRet & CType(moDP, CNSDPBase).Symbol
                End If
                Name = sRet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Gets or sets whether the study is selected.
    ''' </summary>
    ''' <value>The new selected status of the study.</value>
    ''' <returns>The selected status of the study.</returns>
    Public Overrides Property Selected() As Boolean
        Get
            Dim sErrDesc As String
            sErrDesc = ""

            Try
                ' The getter reports the value last assigned.
                Selected = mbSelected

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)

            Dim bChanged As Boolean

            bChanged = (mbSelected <> Value)
            mbSelected = Value
            ' Handles are drawn only when the state changes.
            If bChanged Then
                DrawSelection()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets properties of the study.
    ''' </summary>
    ''' <param name="nPropId">The identifier of the property to be set.</param>
    ''' <param name="Value">The new value of the property.</param>
    Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal Value As Object)

        Dim sErrDesc As String
        sErrDesc = ""

        Dim bNotify As Boolean

        Try
            Select Case nPropId
                Case 100
                    moSettings.lLineStyle = CInt(Value)
                Case 101
                    moSettings.lLineWidth = CInt(Value)
                Case 102
                    moSettings.lColor = CInt(Value)
                Case 103
                    ' Dates are ignored without a data provider, because they cannot be mapped to
                    ' bar offsets.
                    If moDP IsNot Nothing Then mfX1 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                Case 104
                    If moDP IsNot Nothing Then mfX2 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                Case 105
                    mfY1 = CSng(Value)
                Case 106
                    mfY2 = CSng(Value)
                Case 107
                    moSettings.lTag = CInt(Value)
                Case enuTrendLinesPropId.enuGraphType
                    moSettings.GraphType = CType(Value, enuGraphType)
                Case enuTrendLinesPropId.enuChartZone
                    moSettings.nChartZone = CType(Value, enuPCDChartZone)
                Case enuTrendLinesPropId.enuPeriod
                    moSettings.nPeriod = CType(Value, enuPeriodicity)
                Case enuTrendLinesPropId.enuCompression
                    moSettings.nCompression = CType(Value, Short)
                Case enuTrendLinesPropId.enuTPExchange
                    moSettings.sTPExchange = CStr(Value)
                ' Only this flag tells the chart to redraw.
                Case enuTrendLinesPropId.enuShowAcrossTimeframes
                    moSettings.bShowAcrossTimeframes = CBool(Value)
                    bNotify = True
                ' These ids are accepted and ignored.
                Case enuTrendLinesPropId.enuDaysVisible
                Case enuTrendLinesPropId.enuSymbol
            End Select

            If bNotify And moPCD IsNot Nothing Then
                moPCD.GraphChange(Me)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the settings of the study.
    ''' </summary>
    ''' <param name="oValue">The new settings.</param>
    Public Overrides Sub SetSettings(ByVal oValue() As Byte)

        Dim sErrDesc As String
        sErrDesc = ""

        Try
            'Initialize the class with the new values
            moSettings.LoadFromBinary(oValue)
            mbRealLine = CBool(moSettings.nRealLine)

            'Initialize loaded data
            If mbRealLine And moDP IsNot Nothing And _
               moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
                mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
                mfY1 = moSettings.fY1
                mfY2 = moSettings.fY2
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the custom tag of the study.
    ''' </summary>
    ''' <param name="oValue">The new value of the custom tag.</param>
    Public Overrides Sub SetTag(ByVal oValue As Object)

        Dim sErrDesc As String
        sErrDesc = ""

        Try
            moSettings.lTag = CInt(oValue)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the type of the study.
    ''' </summary>
    ''' <returns>The study's type.</returns>
    Public Overrides ReadOnly Property Type() As enuGraphType
        Get
            Dim sErrDesc As String
            sErrDesc = ""

            Try
                Type = enuGraphType.enuGraphTypeRegressionChannel

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Processes the deletion of the study.
    ''' </summary>
    ''' <param name="fX">The x coordinate of the point from which the graph should be deleted.</param>
    ''' <param name="fY">The y coordinate of the point from which the graph should be deleted.</param>
    ''' <param name="fOri_X">The origin x coordinate of the chart.</param>
    ''' <param name="fOri_Y">The origin y coordinate of the chart.</param>
    ''' <param name="fWidth">The width of the chart.</param>
    ''' <param name="fHeight">The height of the chart.</param>
    ''' <returns>True if the study was deleted.</returns>
    Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, _
        ByVal fWidth As Single, ByVal fHeight As Single) As Boolean

        Dim sErrDesc As String
        sErrDesc = ""

        Try
            Dim nElemSelected As enuSelect

            If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

            ' Handle boxes are left out, so only a point on the centre line or a band counts.
            ' Nothing is removed here; the result only reports the hit.
            nElemSelected = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)

            'Return what we are deleting
            Delete = (nElemSelected <> enuSelect.enuSelectNone)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Function

    ''' <summary>
    ''' Method that presents a settings dialog the the user can manage to modify the study settings. It returns
    ''' True if the setting changed, False otherwise.
    ''' </summary>
    ''' <param name="oParent">Parent window handle.</param>
    ''' <returns></returns>
    Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean

        Dim oFormSettings As frmTrendLineSet

        Dim sErrDesc As String
        sErrDesc = ""

        Try
            oFormSettings = New frmTrendLineSet
            '-- connect to the helper
            oFormSettings.Initialize(Me, moPCD)
            oFormSettings.Text = TL("Regression Channel Study Settings")
            oFormSettings.ShowDialog()
            DoSettings = oFormSettings.SettingsChanged
            oFormSettings.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrDesc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Function

    '************************************************************************************
    '* Private Methods
    '************************************************************************************
    Private Sub DrawSelection()

        Dim fX2 As Single
        Dim fY2 As Single

        Dim fX1 As Single
        Dim fY1 As Single

        Dim eOldDrawMode As enuPCDDrawMode
        Dim eOldLineStyle As enuLineStyle
        Dim nOldLineWidth As Short

        ' Handles are 6 by 6 squares around each end, placed in device units.
        fX1 = moPCD.XUserToDev(mfX1, mlScale)
        fY1 = moPCD.YUserToDev(mfY1, mlScale)
        fX2 = moPCD.XUserToDev(mfX2, mlScale)
        fY2 = moPCD.YUserToDev(mfY2, mlScale)

        eOldDrawMode = moPCD.DrawMode
        eOldLineStyle = moPCD.LineStyle
        nOldLineWidth = moPCD.LineWidth
        moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)
        moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
        moPCD.LineWidth = 1
        moPCD.ForeColor = moSettings.lColor
        moPCD.DrawScale = 0
        moPCD.Line(enuLineFlags.B, fX1 - 3, fY1 - 3, fX1 + 3, fY1 + 3, 0, HighLightColor(moPCD.BackColor))
        If Not moSettings.GraphType = enuGraphType.enuGraphTypeRay Then 'Show selection for end point only if it is not a ray line
            moPCD.Line(enuLineFlags.B, fX2 - 3, fY2 - 3, fX2 + 3, fY2 + 3, 0, HighLightColor(moPCD.BackColor))
        End If

        moPCD.LineStyle = eOldLineStyle
        moPCD.LineWidth = nOldLineWidth
        moPCD.DrawMode = eOldDrawMode

    End Sub

    ''' <summary>
    ''' Only the look and the timeframe flag are taken from the defaults. The timeframe binding is
    ''' set from the data provider in Initialize.
    ''' </summary>
    Private Sub SetDefaultSettings(ByRef abySettings() As Byte)

        Dim oTempSet As New CDrawSettingsRegressionChannel

        oTempSet.LoadFromBinary(abySettings)
        With moSettings
            .lColor = oTempSet.lColor
            .lLineStyle = oTempSet.lLineStyle
            .lLineWidth = oTempSet.lLineWidth
            .bShowAcrossTimeframes = oTempSet.bShowAcrossTimeframes
        End With

    End Sub

    Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, _
        ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect

        Dim fLeft As Single
        Dim fRight As Single
        Dim fTop As Single
        Dim fBottom As Single
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single
        Dim fYDevHigh1 As Single
        Dim fYDevHigh2 As Single
        Dim fYDevLow1 As Single
        Dim fYDevLow2 As Single

        ' Until the first point is placed, every position counts as point 2, so the first click
        ' always starts placing.
        If mbRealLine = False Then
            DoSelection = enuSelect.enuSelectPoint2
        Else
            'Convert the points to screen coordinates
            x1 = moPCD.XUserToDev(mfX1, mlScale)
            y1 = moPCD.YUserToDev(mfY1, mlScale)
            x2 = moPCD.XUserToDev(mfX2, mlScale)
            y2 = moPCD.YUserToDev(mfY2, mlScale)

            ' The bands use the width from the last draw.
            fYDevHigh1 = moPCD.YUserToDev(mfDHigh + mfY1, mlScale)
            fYDevHigh2 = moPCD.YUserToDev(mfDHigh + mfY2, mlScale)
            fYDevLow1 = moPCD.YUserToDev(mfY1 - mfDLow, mlScale)
            fYDevLow2 = moPCD.YUserToDev(mfY2 - mfDLow, mlScale)

            'Test if the element is hit
            fLeft = fOri_X
            fTop = fOri_Y
            fRight = fOri_X + fWidth
            fBottom = fOri_Y + fHeight

            ' Clicks outside the chart area never hit.
            If x >= Math.Min(fLeft, fRight) And x <= Math.Max(fLeft, fRight) And _
               y >= Math.Min(fTop, fBottom) And y <= Math.Max(fTop, fBottom) Then

                ' Handles are tested before lines, and point 1 before point 2 when they overlap.
                ' Each handle accepts 3 device units on either axis.
                If bBoxes And Math.Abs(x - x1) <= 3 And Math.Abs(y - y1) <= 3 Then
                    DoSelection = enuSelect.enuSelectPoint1
                ElseIf bBoxes And Math.Abs(x - x2) <= 3 And Math.Abs(y - y2) <= 3 Then
                    DoSelection = enuSelect.enuSelectPoint2
                ElseIf PointOnSegment(x, y, x1, y1, x2, y2, 4) OrElse _
                       PointOnSegment(x, y, x1, fYDevHigh1, x2, fYDevHigh2, 4) OrElse _
                       PointOnSegment(x, y, x1, fYDevLow1, x2, fYDevLow2, 4) Then

                    DoSelection = enuSelect.enuSelectAll
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Least squares fit of the closing prices over the records between the two ends, with x
    ''' counted 1 to J along the span. It returns the fitted prices at both ends and a single band
    ''' width. When both ends map to the same record it returns early and leaves the outputs
    ''' unchanged.
    ''' </summary>
    Private Sub CalculateRegressionLines(ByRef fY1 As Single, ByRef fY2 As Single, ByRef fHighVal As Single, ByRef fLowVal As Single)

        Dim nIndex1 As Integer
        Dim nIndex2 As Integer
        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim fSigmaX As Double
        Dim fSigmaY As Double
        Dim fSigmaXSq As Double
        Dim fSigmaXY As Double
        Dim fAIntercept As Single
        Dim fASlope As Single
        Dim fA As Single
        Dim fB As Single
        Dim fN As Single
        Dim fD As Single
        Dim fSteps As Single
        Dim fDStep As Single
        Dim fY As Single
        Dim fRetVal As Single
        Dim bSwap As Boolean

        nIndex1 = moDP.FindRecordByTBO(CInt(mfX1))
        nIndex2 = moDP.FindRecordByTBO(CInt(mfX2))

        'error check
        If nIndex1 < 0 Then nIndex1 = 0
        If nIndex2 < 0 Then nIndex2 = 0
        ' This test runs before the ends are clamped to the last record. It only catches ends that
        ' find the same record or are both negative.
        If nIndex1 = nIndex2 Then Exit Sub

        If nIndex1 >= moDP.NumRec Then nIndex1 = moDP.NumRec - 1
        If nIndex2 >= moDP.NumRec Then nIndex2 = moDP.NumRec - 1

        ' A span is only fitted left to right. If point 1 lies after point 2, the ends are swapped
        ' for the fit and the fitted prices are swapped back at the end.
        If nIndex1 > nIndex2 Then bSwap = True : K = nIndex1 : nIndex1 = nIndex2 : nIndex2 = K

        'Determine the regression TPC
        J = nIndex2 - nIndex1 + 1

        ' The sums are kept as Double; only the results are narrowed to Single.
        For I = 1 To J
            K = nIndex1 + I - 1
            fSigmaX = fSigmaX + I
            fSigmaY = fSigmaY + moDP.Close(K)
            fSigmaXSq = fSigmaXSq + I * I
            fSigmaXY = fSigmaXY + moDP.Close(K) * I
        Next

        'Compute the intercept and slope. Use a divide by 0 protection
        fAIntercept = CSng(IIf(J <> 0, fSigmaXY - fSigmaX * fSigmaY / J, 0))
        fASlope = CSng(IIf(J <> 0, fSigmaXSq - fSigmaX * fSigmaX / J, 0))
        fA = TIIf(fASlope <> 0, fAIntercept / fASlope, 0)

        fB = CSng(IIf(J <> 0, (fSigmaY - fA * fSigmaX) / J, 0))

        ' These are the fitted prices at x = 1 and x = J. In the example fN = 10 and fD = 14,
        ' giving fDStep = 2 per bar.
        fN = 1 * fA + fB
        fD = J * fA + fB
        fSteps = J - 1
        fDStep = 0
        ' With a single record fSteps is 0, so the step stays 0 and the line is flat.
        If fSteps <> 0 Then fDStep = (fD - fN) / fSteps

        'Calculate the High and Low Channel Deviation
        K = 0
        fRetVal = 0
        For I = nIndex1 To nIndex2
            K = K + 1
            fY = fN + fDStep * (K - 1)
            If Math.Abs(moDP.High(I) - fY) > fRetVal Then
                fRetVal = Math.Abs(moDP.High(I) - fY)
            End If

            If Math.Abs(fY - moDP.Low(I)) > fRetVal Then
                fRetVal = Math.Abs(fY - moDP.Low(I))
            End If
        Next

        fY1 = CSng(IIf(bSwap, fD, fN))
        fY2 = CSng(IIf(bSwap, fN, fD))
        fHighVal = fRetVal
        fLowVal = fRetVal

    End Sub

    Public Sub New()
        moSettings = New CDrawSettingsRegressionChannel
    End Sub

End Class
