' Implements an ellipse chart drawing, or a half-ellipse arc when Arc is set, defined by two
' points drawn through an IOTPicture. X values are positions converted to and from dates by
' ConvertTBOToDate and ConvertDateToTBO. The mouse handlers form a drag cycle: MouseDown hit-tests
' with DoSelection and snapshots the points, MouseMove erases and redraws with an XOR pen while
' mbMouseIn is set, and MouseUp rounds X and reports any change through GraphChange. Persistence
' goes through moSettings: GetSettings turns positions into dates before serializing, while
' SetSettings and Initialize turn stored dates back into positions, so either of those two may run
' first.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility

''' <summary>
''' mbRealLine stays False until the first left click places both points; until then DoSelection
''' reports every click as grabbing point 2, so the first drag stretches the shape out from the
''' click.
''' </summary>
<ComClass("075B7988-2118-416E-9940-F9392AD18488", "6D307590-E894-4389-A12A-3C24EEAB6237")> Public Class CDrawEllipse
	Inherits CGraphBase

	Private moPCD As IOTPicture
	Private mnSelect As enuSelect
	Private mbSelected As Boolean
	Private mbRealLine As Boolean
	''' <summary>
	''' True only during a drag; it switches Draw and DrawSelection to the XOR pen, so drawing the
	''' same shape twice removes it.
	''' </summary>
	Private mbMouseIn As Boolean
	Private moSettings As CDrawSettingsEllipse
	Private mbArc As Boolean

	Private mfX1 As Single
	Private mfX2 As Single
	Private mfY1 As Single
	Private mfY2 As Single
	''' <summary>
	''' Snapshot taken at MouseDown; MouseUp compares the points against it to decide whether to
	''' raise GraphChange.
	''' </summary>
	Private mfX1Orig As Single
	Private mfX2Orig As Single
	Private mfY1Orig As Single
	Private mfY2Orig As Single

	''' <summary>
	''' Last mouse position in user units; enuSelectAll moves both points by the change from this
	''' value, so it is updated after every move.
	''' </summary>
	Private mfX As Single
	Private mfY As Single

	''' <summary>
	''' Viewport from the last Draw or MouseDown, reused when MouseMove and MouseUp redraw without
	''' being given one.
	''' </summary>
	Private mfOri_X As Single
	Private mfOri_Y As Single
	Private mfWidth As Single
	Private mfHeight As Single

	Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
		Dim lLineStyle As enuLineStyle
		Dim nSave As enuPCDDrawMode
		Dim sNativeExceptionInfo As String = String.Empty

		Try
			If moPCD Is Nothing Or moDP Is Nothing OrElse moDP.NumRec = 0 Then Return

			mfOri_X = fOri_X
			mfOri_Y = fOri_Y
			mfWidth = fWidth
			mfHeight = fHeight

			' Handles are drawn before the zero-size check, so a selected shape whose points
			' coincide still shows its endpoint markers.
			If mbSelected Then DrawSelection()

			If mfX1 = mfX2 And mfY1 = mfY2 Then Return

			nSave = moPCD.DrawMode
			lLineStyle = CType(moSettings.lLineStyle, enuLineStyle)

			' During a drag the XOR pen lets MouseMove erase the old image by drawing it again;
			' otherwise a normal copy pen is used.
			moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)
			moPCD.DrawScale = mlScale
			moPCD.ForeColor = moSettings.lColor
			moPCD.LineStyle = lLineStyle
			moPCD.LineWidth = CShort(moSettings.lLineWidth)

			' In arc mode the box is centred vertically on Y1 with half-height |Y2 - Y1|, e.g. Y1
			' = 10 and Y2 = 14 give a box from Y 6 to 18, so point 2 marks the arc's vertical
			' extent.
			If mbArc Then
				' Whether Y2 is above or below Y1 picks the angle order 0 to PI or PI to 0, which
				' selects the half of the ellipse that is drawn.
				If mfY2 > mfY1 Then
					moPCD.Arc(mfX1, mfY1 - Math.Abs(mfY2 - mfY1), mfX2, mfY1 + Math.Abs(mfY2 - mfY1), _
						0, Math.PI, moSettings.lColor, 0, 0, 0)
				Else
					moPCD.Arc(mfX1, mfY1 - Math.Abs(mfY2 - mfY1), mfX2, mfY1 + Math.Abs(mfY2 - mfY1), _
						Math.PI, 0, moSettings.lColor, 0, 0, 0)
				End If

			Else
				' Angles 0 and 0 are passed for the full ellipse inscribed in the box spanned by
				' the two points.
				moPCD.Arc(mfX1, mfY1, mfX2, mfY2, 0, 0, moSettings.lColor, 0, 0, 0)
			End If

			' A selected shape also gets a dashed line between its two defining points.
			If mbSelected Then
				moPCD.LineStyle = enuLineStyle.enuLineStyleDash
				moPCD.Line(0, mfX1, mfY1, mfX2, mfY2, 0, moSettings.lColor)
			End If

			' Only DrawScale and DrawMode are put back; line style, width and colour stay as set
			' here.
			moPCD.DrawScale = 0
			moPCD.DrawMode = nSave

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			' Only exceptions that FilterNativeException accepts (it also fills
			' sNativeExceptionInfo) are caught and logged; the method then returns its default
			' result, and any other exception propagates.
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Sub

	Public Overrides Function GetProperties(ByVal nPropId As Short) As Object
		Dim sNativeExceptionInfo As String = String.Empty

		Try
			Select Case nPropId
				Case 100 '// Line Style
					GetProperties = moSettings.lLineStyle
				Case 101 '// Line Width
					GetProperties = moSettings.lLineWidth
				Case 102 '// Color
					GetProperties = moSettings.lColor
				Case 103 '// x1
					If Not moDP Is Nothing Then
						' X leaves as a date, converted with the drawing's own timeframe settings;
						' without data the current time is returned instead.
						GetProperties = OSGraphs.modGraphMain.ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					Else
						GetProperties = Now
					End If
				Case 104 '// x2
					If Not moDP Is Nothing Then
						GetProperties = OSGraphs.modGraphMain.ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					Else
						GetProperties = Now
					End If
				Case 105 '// Y1
					GetProperties = mfY1
				Case 106 '// Y2
					GetProperties = mfY2
				Case 107 '// Tag
					GetProperties = moSettings.lTag
				Case nPropIdFixed.nPropId_GraphType
					GetProperties = moSettings.GraphType
				Case nPropIdFixed.nPropId_ChartZone
					GetProperties = moSettings.nChartZone
				Case nPropIdFixed.nPropId_Period
					GetProperties = moSettings.nPeriod
				Case nPropIdFixed.nPropId_Compression
					GetProperties = moSettings.nCompression
				Case nPropIdFixed.nPropId_Exchange
					GetProperties = moSettings.sTPExchange
				Case nPropIdFixed.nPropId_ShowAcrossTimeframes
					GetProperties = moSettings.bShowAcrossTimeframes
				Case Else
					' Unknown property ids give 0 rather than an error.
					GetProperties = 0
			End Select

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Overrides Function GetSettings() As Byte()
		Dim sNativeExceptionInfo As String = String.Empty

		Try
			If IsEmpty Then
				' Returning Nothing keeps an unplaced or zero-size shape out of the saved
				' settings.
				GetSettings = Nothing
			Else
				If Not moDP Is Nothing Then
					' Dates are refreshed only when the chart's periodicity and compression match
					' the drawing's own; otherwise the previously stored dates are kept, while Y
					' values are always copied.
					If moDP.Periodicity = moSettings.nPeriod AndAlso moDP.Compression = moSettings.nCompression Then
						moSettings.dX1 = OSGraphs.modGraphMain.ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
						moSettings.dX2 = OSGraphs.modGraphMain.ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					End If
					moSettings.fY1 = mfY1
					moSettings.fY2 = mfY2
				End If

				' SetSettings reads this back with CBool, so any nonzero byte means the shape was
				' placed.
				moSettings.nRealLine = CByte(mbRealLine)

				GetSettings = moSettings.WriteToBinary()
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Overrides Function GetTag() As Object
		Dim sNativeExceptionInfo As String = String.Empty

		Try
			GetTag = moSettings.lTag

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Overrides Sub Initialize(ByVal oPicture As IOTPicture, ByVal oGraphManager As IOTGraphManager, ByVal oDP As COTDPBase)
		Dim sNativeExceptionInfo As String = String.Empty
		Dim oDefaultSettings As Object

		Try
			' Both references are stored before the data check, so the picture is kept even when
			' no data is attached.
			moDP = oDP
			moPCD = oPicture

			If moDP Is Nothing Then Exit Sub

			' A new, unplaced drawing takes default style settings for its graph type, or the
			' palette's graph-line colour, and adopts the current chart's timeframe and exchange.
			If mbRealLine = False Then
				If moPCD.GetDefaultSettings(moSettings.GraphType, oDefaultSettings) Then
					SetDefaultSettings(oDefaultSettings)
				Else
					moSettings.lColor = moPCD.Palette(enuPCDPalette.enuPalGraphLine)
				End If

				moSettings.nPeriod = moDP.Periodicity
				moSettings.nCompression = moDP.Compression
				moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
			Else
				' A shape loaded earlier by SetSettings without data gets its positions rebuilt
				' here; if either stored date is the zero OLE Automation date, it reverts to
				' unplaced.
				If moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
					mfX1 = ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					mfX2 = ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					mfY1 = moSettings.fY1
					mfY2 = moSettings.fY2
				Else
					mbRealLine = False
				End If
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Sub

	Public Overrides ReadOnly Property IsEmpty() As Boolean
		Get
			Dim sNativeExceptionInfo As String = String.Empty

			Try
				' Not binds tighter than And, so the result is True only with data attached, the
				' shape not selected, and either X not positive or both points equal; with no data
				' it is always False.
				IsEmpty = Not moDP Is Nothing And Not mbSelected And (mfX1 <= 0 Or mfX2 <= 0 Or (mfX1 = mfX2 And mfY1 = mfY2))

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
			End Try
		End Get
	End Property

	Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean
		Dim bP1, bP2 As Boolean
		Dim udtPoint1, udtPoint2 As TypePoint
		Dim udtMin, udtMax As TypePoint
		Dim udtIntersectPoint1, udtIntersectPoint2 As TypePoint
		Dim dTempDate As Date
		Dim sNativeExceptionInfo As String = String.Empty

		Try
			' The date bounds may arrive in either order; they are swapped so the range tests
			' below hold.
			If dMinX > dMaxX Then
				dTempDate = dMinX
				dMinX = dMaxX
				dMaxX = dTempDate
			End If

			' The visible window is normalized so udtMin holds the smaller and udtMax the larger
			' coordinates.
			udtMin.dX = Math.Min(fX1, fX2)
			udtMin.dY = Math.Min(fY1, fY2)

			udtMax.dX = Math.Max(fX1, fX2)
			udtMax.dY = Math.Max(fY1, fY2)

			With moSettings
				' Any stored date outside the date range makes the drawing outdated at once.
				If .dX1 < dMinX Or .dX1 > dMaxX Or .dX2 < dMinX Or .dX2 > dMaxX Then
					IsOutdated = True
					Exit Function
				Else
					If .nCompression > 0 Then
						'// The positions are not intraday
						If .bShowAcrossTimeframes = True Then
							udtPoint1.dX = oDP.ConvertDateToTBO(.dX1, oDP.Periodicity, oDP.Compression)
							udtPoint1.dY = .fY1
							udtPoint2.dX = oDP.ConvertDateToTBO(.dX2, oDP.Periodicity, oDP.Compression)
							udtPoint2.dY = .fY2
						Else
							udtPoint1.dX = oDP.ConvertDateToTBO(.dX1, .nPeriod, .nCompression)
							udtPoint1.dY = .fY1
							udtPoint2.dX = oDP.ConvertDateToTBO(.dX2, .nPeriod, .nCompression)
							udtPoint2.dY = .fY2
						End If
					Else
						' A compression of zero or less always counts as outdated.
						IsOutdated = True
						Exit Function
					End If
				End If
			End With

			'// Check if the Ellipse is inside the visible range
			bP1 = PointInRect(udtPoint1, udtMin, udtMax, True)
			' Either defining point inside the window is enough to keep the drawing.
			bP2 = PointInRect(udtPoint2, udtMin, udtMax, True)
			If bP1 Or bP2 Then
				IsOutdated = False
				Exit Function
			End If

			With moSettings
				'// Check if the visible window intersects with the positions interval
				If Not IntersectLineRect(udtPoint1, udtPoint2, udtMin, udtMax, udtIntersectPoint1, udtIntersectPoint2) Then
					'// If screen allows timeframes change then show the position else don't
					If moSettings.nPeriod <> oDP.Periodicity OrElse moSettings.nCompression <> oDP.Compression Then
						' A segment that misses the window is kept only when the chart's timeframe
						' differs from the drawing's.
						IsOutdated = False
					Else
						IsOutdated = True
					End If
					Exit Function
				End If
			End With

			' The stored dates and Y values are replaced by the intersection points from
			' IntersectLineRect, so later SetSettings or Initialize calls rebuild the shape from
			' these clipped points.
			With moSettings
				If .bShowAcrossTimeframes Then
					.dX1 = oDP.ConvertTBOToDate(udtIntersectPoint1.dX, oDP.Periodicity, oDP.Compression)
					.dX2 = oDP.ConvertTBOToDate(udtIntersectPoint2.dX, oDP.Periodicity, oDP.Compression)
				Else
					.dX1 = oDP.ConvertTBOToDate(udtIntersectPoint1.dX, .nPeriod, .nCompression)
					.dX2 = oDP.ConvertTBOToDate(udtIntersectPoint2.dX, .nPeriod, .nCompression)
				End If
				.fY1 = CSng(udtIntersectPoint1.dY)
				.fY2 = CSng(udtIntersectPoint2.dY)
			End With

			IsOutdated = False

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Overrides Function MouseDown(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
		Dim nSelect As enuSelect
		Dim sNativeExceptionInfo As String = String.Empty

		Try
			mfOri_X = fOri_X
			mfOri_Y = fOri_Y
			mfWidth = fWidth
			mfHeight = fHeight

			If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

			' A drag left open, for instance by a missed button release, is finished through
			' MouseUp before a new hit test.
			If mbMouseIn Then
				Call MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
				mbMouseIn = False
			End If

			nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)

			' Only the left button starts a drag; other buttons still run the hit test and update
			' Selected.
			If (nButton And enuMouseButtons.enuLeftButton) <> 0 Then
				mfX1Orig = mfX1
				mfX2Orig = mfX2
				mfY1Orig = mfY1
				mfY2Orig = mfY2

				mnSelect = nSelect
				' Any nonzero enuSelect value starts a drag.
				mbMouseIn = CBool(mnSelect)

				mfX = moPCD.XDevToUser(fX, mlScale)
				mfY = moPCD.YDevToUser(fY, mlScale)

				' The first left click on an unplaced shape puts both points at the cursor;
				' DoSelection has already returned enuSelectPoint2, so the drag that follows moves
				' the second point.
				If Not mbRealLine Then
					mbRealLine = True
					mfX1 = mfX
					mfX2 = mfX
					mfY1 = mfY
					mfY2 = mfY
				End If
			End If

			MouseDown = CBool(nSelect)
			' Setting Selected draws the handles only when the selection state actually changes.
			Selected = CBool(nSelect)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Overrides Function MouseMove(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
		Dim fValueX, fValueY As Single
		Dim bUseMagnet As Boolean
		Dim sNativeExceptionInfo As String = String.Empty

		Try
			' Moves are handled only while a drag is active.
			If mbMouseIn = False Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function

			MouseMove = True

			' With the XOR pen on, this draw erases the image at the old coordinates.
			Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

			' The price magnet may snap a single moving point, but never a whole-shape move.
			bUseMagnet = moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuSelectPoint2)

			moPCD.PointDevToUser(fX, fY, fValueX, fValueY, bUseMagnet, mlScale)

			Select Case mnSelect
				Case enuSelect.enuSelectPoint1
					mfX1 = fValueX
					mfY1 = fValueY
				Case enuSelect.enuSelectPoint2
					mfX2 = fValueX
					mfY2 = fValueY
				' Whole-shape moves add the change since the last move to both points, e.g. mfX =
				' 10 and a new X of 12 shift both X values by 2.
				Case enuSelect.enuSelectAll
					mfX1 = mfX1 + (fValueX - mfX)
					mfY1 = mfY1 + (fValueY - mfY)
					mfX2 = mfX2 + (fValueX - mfX)
					mfY2 = mfY2 + (fValueY - mfY)
			End Select

			mfX = fValueX
			mfY = fValueY

			' Draws the shape at its new coordinates, still with the XOR pen.
			Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Overrides Function MouseUp(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
		Dim sNativeExceptionInfo As String = String.Empty

		Try
			If mbMouseIn = False Or moPCD Is Nothing Or moDP Is Nothing Then Exit Function

			' The XOR image is erased first; clearing mbMouseIn then makes the next Draw use the
			' copy pen.
			Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
			mbMouseIn = False
			' X snaps to whole positions, e.g. 12.6 becomes 13; Math.Round rounds halves to even,
			' so 12.5 becomes 12. Y is not rounded.
			mfX1 = CSng(Math.Round(mfX1))
			mfX2 = CSng(Math.Round(mfX2))
			Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)

			mnSelect = enuSelect.enuSelectNone
			' GraphChange fires only if some point differs from the MouseDown snapshot, so a plain
			' click raises no change.
			If mfX1Orig <> mfX1 Or mfX2Orig <> mfX2 Or mfY1Orig <> mfY1 Or mfY2Orig <> mfY2 Then
				moPCD.GraphChange(Me)
			End If

			MouseUp = True

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Overrides ReadOnly Property Name() As String
		Get
			Dim sTemp As String
			Dim sNativeExceptionInfo As String = String.Empty

			Try
				' The name is the class label followed by the data's symbol, or the label alone
				' without data.
				sTemp = "CDrawEllipse: "
				If Not moDP Is Nothing Then
					sTemp = sTemp & moDP.Symbol
				End If
				Name = sTemp

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
			End Try
		End Get
	End Property

	Public Overrides Property Selected() As Boolean
		Get
			Dim sNativeExceptionInfo As String = String.Empty

			Try
				' Reading and writing both use the marker flag mbSelected.
				Selected = mbSelected

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
			End Try
		End Get
		Set(ByVal Value As Boolean)
			' Handles are drawn again only when the state flips; the draw happens after mbSelected
			' is set.
			Dim bRedraw As Boolean = (mbSelected <> Value)

			mbSelected = Value

			If bRedraw Then DrawSelection()
		End Set
	End Property

	Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal Value As Object)
		Dim sNativeExceptionInfo As String = String.Empty
		Dim bResetIntradayLevels As Boolean

		Try
			Select Case nPropId
				Case 100 '// Line Style
					moSettings.lLineStyle = CInt(Value)

				Case 101 '// Line Width
					moSettings.lLineWidth = CInt(Value)

				Case 102 '// Color
					moSettings.lColor = CInt(Value)

				Case 103 '// x1
					If Not moDP Is Nothing Then
						mfX1 = OSGraphs.modGraphMain.ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					End If

				Case 104 '// x2
					If Not moDP Is Nothing Then
						mfX2 = OSGraphs.modGraphMain.ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					End If

				Case 105 '// Y1
					mfY1 = CSng(Value)

				Case 106 '// Y2
					mfY2 = CSng(Value)

				Case 107 '// Tag
					moSettings.lTag = CInt(Value)

				Case nPropIdFixed.nPropId_GraphType
					moSettings.GraphType = CInt(Value)

				Case nPropIdFixed.nPropId_ChartZone
					moSettings.nChartZone = CType(Value, enuPCDChartZone)

				' This id is accepted and ignored, as is nPropId_ZoomFactor below.
				Case nPropIdFixed.nPropId_PHCurrentPeriodicity

				Case nPropIdFixed.nPropId_Period
					moSettings.nPeriod = CType(Value, enuPeriodicity)

				Case nPropIdFixed.nPropId_Compression
					moSettings.nCompression = CShort(Value)

				Case nPropIdFixed.nPropId_Exchange
					moSettings.sTPExchange = CStr(Value)

				Case nPropIdFixed.nPropId_ZoomFactor

				Case nPropIdFixed.nPropId_ShowAcrossTimeframes
					moSettings.bShowAcrossTimeframes = CBool(Value)
					bResetIntradayLevels = True

			End Select

			' Changing ShowAcrossTimeframes changes how dates map to positions, so the host is
			' told through GraphChange.
			If bResetIntradayLevels And Not moPCD Is Nothing Then
				moPCD.GraphChange(Me)
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Sub

	Public Overrides Sub SetSettings(ByVal oValue As Byte())
		Dim sNativeExceptionInfo As String = String.Empty

		Try
			moSettings.LoadFromBinary(oValue)
			mbRealLine = CBool(moSettings.nRealLine)

			' Positions are rebuilt only when data is attached and both dates are set; otherwise
			' Initialize does it once data arrives.
			If mbRealLine And Not moDP Is Nothing Then
				If moSettings.dX1 <> Date.FromOADate(0) And moSettings.dX2 <> Date.FromOADate(0) Then
					mfX1 = OSGraphs.modGraphMain.ConvertDateToTBO(moSettings.dX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					mfX2 = OSGraphs.modGraphMain.ConvertDateToTBO(moSettings.dX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					mfY1 = moSettings.fY1
					mfY2 = moSettings.fY2
				End If
			End If

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Sub

	Public Overrides Sub SetTag(ByVal oValue As Object)
		Dim sNativeExceptionInfo As String = String.Empty

		Try
			moSettings.lTag = CInt(oValue)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Sub

	Public Overrides ReadOnly Property [Type]() As enuGraphType
		Get
			Dim sNativeExceptionInfo As String = String.Empty

			Try
				If mbArc Then
					[Type] = enuGraphType.enuGraphTypeArc
				Else
					[Type] = enuGraphType.enuGraphTypeEllipse
				End If

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
			End Try
		End Get
	End Property

	Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
		Dim nSelect As enuSelect
		Dim sNativeExceptionInfo As String = String.Empty

		Try
			If moPCD Is Nothing Or moDP Is Nothing Then Exit Function

			' Endpoint boxes are left out, so only the curve itself (or any point while unplaced)
			' counts as a hit for deletion.
			nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)
			Delete = CBool(nSelect)

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean
		Dim frmNewSettings As frmTrendLineSet
		Dim sNativeExceptionInfo As String = String.Empty

		Try
			frmNewSettings = New frmTrendLineSet
			frmNewSettings.Initialize(Me, moPCD)

			If mbArc Then
				frmNewSettings.Text = TL("Arc Line Settings")
			Else
				frmNewSettings.Text = TL("Ellipse Line Settings")
			End If
			frmNewSettings.ShowDialog()

			' The dialog is modal; its SettingsChanged flag is read before the form is disposed.
			DoSettings = frmNewSettings.SettingsChanged
			frmNewSettings.Dispose()

		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
		End Try
	End Function

	Private Sub DrawSelection()
		Dim fX1, fX2, fY1, fY2 As Single
		Dim nSave As enuPCDDrawMode
		Dim lLineStyle As enuLineStyle
		Dim nLineWidth As Short

		' Endpoints go to device units because the handle markers have a fixed pixel size.
		fX1 = moPCD.XUserToDev(mfX1, mlScale)
		fY1 = moPCD.YUserToDev(mfY1, mlScale)
		fX2 = moPCD.XUserToDev(mfX2, mlScale)
		fY2 = moPCD.YUserToDev(mfY2, mlScale)

		nSave = moPCD.DrawMode
		lLineStyle = moPCD.LineStyle
		nLineWidth = moPCD.LineWidth

		' Handles use the same XOR-or-copy choice as Draw, so a drag erases and redraws them in
		' step.
		moPCD.DrawMode = CType(IIf(mbMouseIn, enuPCDDrawMode.enuDrawXorPen, enuPCDDrawMode.enuDrawCopyPen), enuPCDDrawMode)
		moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
		moPCD.LineWidth = 1
		moPCD.ForeColor = moSettings.lColor
		moPCD.DrawScale = 0

		' Each marker spans 3 device units around its endpoint, matching the 3-unit tolerance
		' DoSelection uses to grab a point.
		moPCD.Line(22, fX1 - 3, fY1 - 3, fX1 + 3, fY1 + 3, 0, HighLightColor(moPCD.BackColor))
		moPCD.Line(22, fX2 - 3, fY2 - 3, fX2 + 3, fY2 + 3, 0, HighLightColor(moPCD.BackColor))

		' Line style, width and draw mode are restored; ForeColor and DrawScale are left as set
		' here.
		moPCD.LineStyle = lLineStyle
		moPCD.LineWidth = nLineWidth
		moPCD.DrawMode = nSave

	End Sub

	Private Sub SetDefaultSettings(ByRef abySettings() As Byte)
		Dim oSettings As CDrawSettingsEllipse

		' A temporary settings object, with its Arc flag matching this shape, is loaded so that
		' only style fields are copied; coordinates, timeframe and tag in moSettings stay
		' untouched.
		oSettings = New CDrawSettingsEllipse()
		If mbArc Then
			oSettings.Arc = True
		End If
		oSettings.LoadFromBinary(abySettings)

		With moSettings
			.lColor = oSettings.lColor
			.lLineStyle = oSettings.lLineStyle
			.lLineWidth = oSettings.lLineWidth
			.bShowAcrossTimeframes = oSettings.bShowAcrossTimeframes
		End With
	End Sub

	Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect
		Dim nSelect As enuSelect
		Dim fX1, fX2, fY1, fY2, nX3, nY3 As Single
		Dim fTmpX1, fTmpX2, fTmpY1, fTmpY2 As Single

		nSelect = enuSelect.enuSelectNone

		' An unplaced shape reports enuSelectPoint2 for any click, wherever it lands.
		If Not mbRealLine Then
			nSelect = enuSelect.enuSelectPoint2
		Else
			' For arcs, nY3 and nX3 both hold device Y values: the top and bottom of the box that
			' Draw uses, derived from Y1 plus or minus |Y2 - Y1|.
			If mbArc Then
				fX1 = moPCD.XUserToDev(mfX1, mlScale)
				nY3 = moPCD.YUserToDev(mfY1 - Math.Abs(mfY2 - mfY1), mlScale)
				fY1 = moPCD.YUserToDev(mfY1, mlScale)
				fX2 = moPCD.XUserToDev(mfX2, mlScale)
				nX3 = moPCD.YUserToDev(mfY1 + Math.Abs(mfY2 - mfY1), mlScale)
				fY2 = moPCD.YUserToDev(mfY2, mlScale)
			Else
				fX1 = moPCD.XUserToDev(mfX1, mlScale)
				fY1 = moPCD.YUserToDev(mfY1, mlScale)
				fX2 = moPCD.XUserToDev(mfX2, mlScale)
				fY2 = moPCD.YUserToDev(mfY2, mlScale)
			End If

			fTmpX1 = fOri_X
			fTmpY1 = fOri_Y
			fTmpX2 = fOri_X + fWidth
			fTmpY2 = fOri_Y + fHeight

			' Clicks outside the viewport never select; Min and Max allow a negative width or
			' height.
			If x >= Math.Min(fTmpX1, fTmpX2) And x <= Math.Max(fTmpX1, fTmpX2) And _
					(y >= Math.Min(fTmpY1, fTmpY2) And y <= Math.Max(fTmpY1, fTmpY2)) Then
				' A click within 3 device units of an endpoint on both axes grabs that point;
				' point 1 wins when both endpoints are within reach.
				If bBoxes And Math.Abs(x - fX1) <= 3 And Math.Abs(y - fY1) <= 3 Then
					nSelect = enuSelect.enuSelectPoint1 'Touched first vertex
				ElseIf bBoxes And Math.Abs(x - fX2) <= 3 And Math.Abs(y - fY2) <= 3 Then
					nSelect = enuSelect.enuSelectPoint2 'Touched second vertex
				Else
					' Otherwise a click within 4 units of the curve, checked with PointOnArc
					' against the same box Draw uses, selects the whole shape.
					If mbArc Then
						If PointOnArc(x, y, fX1, nY3, fX2, nX3, 4) Then
							nSelect = enuSelect.enuSelectAll
						End If
					Else
						If PointOnArc(x, y, fX1, fY1, fX2, fY2, 4) Then
							nSelect = enuSelect.enuSelectAll
						End If
					End If
				End If
			End If
		End If

		DoSelection = nSelect
	End Function

	Public Property Arc() As Boolean
		Get
			Dim sNativeExceptionInfo As String = String.Empty

			Try
				Arc = mbArc

			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
			End Try
		End Get
		Set(ByVal Value As Boolean)

			' The flag is copied into moSettings so that saved settings and defaults loaded later
			' keep the arc or ellipse choice.
			mbArc = Value
			moSettings.Arc = mbArc

		End Set
	End Property


	''' <summary>
	''' Zero means no hit; callers use CBool on these values to test for any hit.
	''' </summary>
	Private Enum enuSelect
		enuSelectNone = 0
		enuSelectPoint1 = 1
		enuSelectPoint2 = 2
		enuSelectAll = 3
	End Enum

	Public Sub New()
		' moSettings is created here, so every other member can use it without a null check.
		moSettings = New CDrawSettingsEllipse
	End Sub

End Class
