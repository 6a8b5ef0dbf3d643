' Draws an Andrews' pitchfork on an IOTPicture chart and lets the user create, drag and reshape it
' with the mouse. Point 1 starts a median line aimed at the midpoint of points 2 and 3. Two lines
' parallel to it start at points 2 and 3, a segment joins points 2 and 3, and CalculateLines
' extends all three parallels to the left or right edge of the visible area. While a new pitchfork
' is being created, the first left click fixes point 1 and the drag moves the midpoint, with
' points 2 and 3 held 20 pixels above and below it; MouseUp then switches to editing mode, where
' points 2 and 3 move on their own and the midpoint is derived from them. During a drag Draw uses
' an XOR pen, so MouseMove and MouseUp call it once to erase the old figure and again to paint the
' new one. Points live in fields as x offsets and prices and are saved in a CDrawSettingsPitchfork
' as dates, which SetSettings or Initialize, whichever runs with a data provider present, turn
' back into x offsets.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility.modUtility
Imports OSUtility.modGraphUtils

''' <summary>
''' The attribute supplies the class and interface GUIDs under which this graph type is exposed to
''' COM.
''' </summary>
<ComClass("D7F2460C-F408-48C0-A438-6730F2A93EA5", "A939FA8B-7371-4178-9D01-9AB8684A13B3")> _
Public Class CDrawPitchfork
	Inherits CGraphBase
	
	' Enum with the different Select modes
	Private Enum enuSelect
		enuSelectNone
		enuSelectPoint1
		enuSelectPoint2
		enuSelectPoint3
		''' <summary>
		''' Used only while a new pitchfork is being placed: DoSelection returns it for any click
		''' until mbRealLine is set, and MouseMove then moves mfMidX/mfMidY.
		''' </summary>
		enuSelectPointMid
		''' <summary>
		''' Returned for a click on any of the four lines; MouseMove then shifts all three points by
		''' the same delta.
		''' </summary>
		enuSelectAll
	End Enum
	
	'PCD on which the graph is drawn
	Private moPCD As IOTPicture
	
	'local variabers
	Private mnSelect As enuSelect
	''' <summary>
	''' Set through the Selected property; while true, Draw and the property setter paint handle
	''' boxes through DrawSelection.
	''' </summary>
	Private mbSelected As Boolean
	''' <summary>
	''' False until the first left click places point 1; persisted as moSettings.nRealLine, and
	''' while false DoSelection treats every click as a midpoint drag.
	''' </summary>
	Private mbRealLine As Boolean
	''' <summary>
	''' True from a MouseDown that hit the graph until MouseUp, with mnSelect holding the dragged
	''' part for the same period; it switches Draw and DrawSelection to the XOR pen and gates
	''' MouseMove and MouseUp.
	''' </summary>
	Private mbMouseIn As Boolean
	''' <summary>
	''' False while a new pitchfork is shaped, when points 2 and 3 follow the midpoint; set by
	''' MouseUp, or by Initialize for a loaded graph, after which the midpoint is derived from
	''' points 2 and 3.
	''' </summary>
	Private mbEditing As Boolean
	
	'persisted settings
	Private moSettings As CDrawSettingsPitchfork
	' graph values
	Private mfX1 As Single
	''' <summary>
	''' Point 1 (mfX1, mfY1) starts the median line, and points 2 and 3 are the ends of the cross
	''' segment; x values are in the units ConvertTBOToDate turns into dates, and y values are
	''' prices.
	''' </summary>
	Private mfX2 As Single
	Private mfX3 As Single
	Private mfY1 As Single
	Private mfY2 As Single
	Private mfY3 As Single
	
	' mid point of the line between the high and low point of the pitchforkursor
	Private mfMidX As Single
	Private mfMidY As Single
	' values of the high and low points
	Private mfYH As Single
	''' <summary>
	''' Written by Draw from CalculateLines and read by DoSelection to hit-test the two outer lines,
	''' so a hit test before the first Draw sees the field defaults of zero.
	''' </summary>
	Private mfYL As Single
	' last x and y value of the bottom of the pitchforkursor
	Private mfLastX As Single
	''' <summary>
	''' Set by CalculateLines to the x of the visible edge the lines run to and the median's y
	''' there; DoSelection uses them as line end points.
	''' </summary>
	Private mfLastY As Single
	' original values befor start editing the graph
	Private mfX1Orig As Single
	''' <summary>
	''' Snapshot taken by MouseDown; MouseUp compares against it to decide whether to raise
	''' GraphChange.
	''' </summary>
	Private mfX2Orig As Single
	Private mfY1Orig As Single
	Private mfY2Orig As Single
	Private mfX3Orig As Single
	Private mfY3Orig As Single
	'screen values during move
	Private mfX As Single
	''' <summary>
	''' Last mouse position in user units during a drag; MouseMove uses the difference from it to
	''' translate the whole figure.
	''' </summary>
	Private mfY As Single
	''' <summary>
	''' Plot area last passed to Draw or MouseDown; MouseMove and MouseUp redraw with it, and
	''' CalculateLines turns it into the visible x range.
	''' </summary>
	Private mfOri_X As Single
	Private mfOri_Y As Single
	Private mfWidth As Single
	Private mfHeight As Single
	
	''' <summary>
	''' Paints the pitchfork with the settings' colour, style and width. Because the pen is XOR
	''' while mbMouseIn is set, a second call with unchanged points erases what the first one drew.
	''' </summary>
	Public Overrides Sub Draw(ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
		'draw the pitchfork
		
		Dim sEL As String = ""
		
		Dim nPCDDm As enuPCDDrawMode
		Dim nLS As enuLineStyle
		
		Dim fYH As Single
		Dim fYL As Single
		Dim fY As Single
		Dim fXH As Single
		Dim fXL As Single
		Dim fX As Single
		
		Try
			' Nothing is drawn without a picture, a data provider and at least one record; the
			' area is stored only after these checks pass.
			If moPCD Is Nothing Or moDP Is Nothing Then Exit Sub
			If moDP.NumRec = 0 Then Exit Sub
			
			'store the data for redraw
			mfOri_X = fOri_X
			mfOri_Y = fOri_Y
			mfWidth = fWidth
			mfHeight = fHeight
			
			' Handles are drawn before the degenerate check below, so a selected but collapsed
			' pitchfork still shows its boxes.
			If mbSelected Then Call DrawSelection()
			
			If mbEditing Then
				' In editing mode two coincident points leave no usable figure, e.g. points 2 and
				' 3 both at (20, 110); And binds tighter than Or, so each pair is compared on both
				' x and y.
				If mfX1 = mfX2 And mfY1 = mfY2 Or mfX2 = mfX3 And mfY2 = mfY3 Or mfX1 = mfX3 And mfY1 = mfY3 Then
					Exit Sub
				End If
			Else
				' During creation the figure is skipped while the midpoint still sits on point 1,
				' which is the state right after the first click and before any drag.
				If mfX1 = mfMidX And mfY1 = mfMidY Then
					Exit Sub
				End If
			End If
			
			' set the draw properties
			nPCDDm = moPCD.DrawMode
			nLS = moSettings.nStyle
			
			' XOR during a drag makes each paint reversible; otherwise the lines are painted with
			' the normal copy pen.
			If mbMouseIn Then
				moPCD.DrawMode = enuPCDDrawMode.enuDrawXorPen
			Else
				moPCD.DrawMode = enuPCDDrawMode.enuDrawCopyPen
			End If
			
			' DrawScale is set to mlScale for the user-coordinate lines and reset to 0 at the end,
			' the value DrawSelection works with.
			moPCD.DrawScale = mlScale
			moPCD.ForeColor = moSettings.nColor
			moPCD.LineStyle = nLS
			moPCD.LineWidth = moSettings.nWidth
			
			' Get the coordinates of the line
			Call CalculateLines(fYH, fYL, fY, fXH, fXL, fX, nStartRec, nEndRec)
			
			' Kept for DoSelection, which needs the outer line end heights without recomputing
			' them. The four lines below are the median from point 1, the lines from points 2 and
			' 3 to the edge, and the cross segment between points 3 and 2.
			mfYH = fYH
			mfYL = fYL
			
			' draw the pitchfork
			moPCD.Line(0, mfX1, mfY1, fX, fY, 0, moSettings.nColor)
			moPCD.Line(0, mfX2, mfY2, fXH, fYH, 0, moSettings.nColor)
			moPCD.Line(0, mfX3, mfY3, fXL, fYL, 0, moSettings.nColor)
			moPCD.Line(0, mfX3, mfY3, mfX2, mfY2, 0, moSettings.nColor)
			
			' Only DrawScale and DrawMode are restored; colour, style and width stay as set above.
			moPCD.DrawScale = 0
			moPCD.DrawMode = nPCDDm
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Sub
	
	''' <summary>
	''' Maps a property id to the current value. The three x values come back as dates converted
	''' with the settings' timeframe, or as the current time when no data provider is attached. The
	''' y values come back as raw prices, and an unknown id yields 0.
	''' </summary>
	Public Overrides Function GetProperties(ByVal nPropId As Short) As Object
		Dim sEL As String = ""
		
		Try
			' Return the requested property value
			Select Case nPropId
				Case enuPropColor
					GetProperties = moSettings.nColor
					Exit Function
					
				Case enuPropWidth
					GetProperties = moSettings.nWidth
					Exit Function
					
				Case enuPropLineStyle
					GetProperties = moSettings.nStyle
					Exit Function
					
				Case enuPropP1x
					If Not moDP Is Nothing Then
						GetProperties = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					Else
						GetProperties = Now
					End If
					Exit Function
					
				Case enuPropP2x
					If Not moDP Is Nothing Then
						GetProperties = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					Else
						GetProperties = Now
					End If
					Exit Function
				Case enuPropP3x
					If Not moDP Is Nothing Then
						GetProperties = ConvertTBOToDate(mfX3, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					Else
						GetProperties = Now
					End If
					Exit Function
					
				Case enuPropP1y
					GetProperties = mfY1
					Exit Function
					
				Case enuPropP2y
					GetProperties = mfY2
					Exit Function
				Case enuPropP3y
					GetProperties = mfY3
					Exit Function
					
				Case enuPropTag
					GetProperties = moSettings.lTag
					Exit Function
					
				Case enuPropShowAcrossTimeframes
					GetProperties = moSettings.bShowAcrossTimeframes
					Exit Function
					
				Case enuPropCompression
					GetProperties = moSettings.nCompression
					Exit Function
					
				Case enuPropPeriodicity
					GetProperties = moSettings.nPeriod
					Exit Function
				Case enuPropChartZone
					GetProperties = moSettings.nChartZone
					Exit Function
					
				Case enuPropExchange
					GetProperties = moSettings.sTPExchange
					Exit Function
					
				Case enuPropGraphType
					GetProperties = moSettings.GraphType
					Exit Function
					
				Case Else
					GetProperties = 0
			End Select
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Function
	
	''' <summary>
	''' Returns the serialized settings, or Nothing when IsEmpty reports a degenerate pitchfork.
	''' </summary>
	Public Overrides Function GetSettings() As Byte()
		Dim sEL As String = ""
		
		Try
			If IsEmpty Then
				GetSettings = Nothing
				Exit Function
			End If
			
			If Not moDP Is Nothing Then
				' Dates are rewritten from the x offsets only when the provider's periodicity and
				' compression equal the stored ones; otherwise the previously stored dates are
				' kept, while the prices below are still updated.
				If moDP.Periodicity = moSettings.nPeriod And moDP.Compression = moSettings.nCompression Then
					moSettings.dCenterX = ConvertTBOToDate(mfX1, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					moSettings.dHighX = ConvertTBOToDate(mfX2, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					moSettings.dLowX = ConvertTBOToDate(mfX3, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
				End If
				moSettings.fCenterY = mfY1
				moSettings.fHighY = mfY2
				moSettings.fLowY = mfY3
			End If
			' Persisting this flag lets SetSettings tell a placed pitchfork from one that was
			' never clicked.
			moSettings.nRealLine = mbRealLine
			GetSettings = moSettings.WriteToBinary
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Function
	
	Public Overrides Function GetTag() As Object
		Dim sEL As String = ""
		
		Try
			GetTag = moSettings.lTag
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Function
	
	''' <summary>
	''' Attaches the picture and data provider. A new pitchfork loads its default appearance and
	''' records the provider's timeframe and exchange. A loaded one with all three dates set has its
	''' points rebuilt and enters editing mode, and a loaded one missing a date is reset to an
	''' unplaced pitchfork. SetSettings has to run first for mbRealLine to reflect saved data.
	''' </summary>
	Public Overrides Sub Initialize( _
	ByVal oPicture As IOTPicture, _
	ByVal oGraphManager As IOTGraphManager, _
	ByVal oDP As COTDPBase)
		Dim sEL As String = ""
		
		Dim abySettings() As Byte
		
		Try
			moDP = oDP
			moPCD = oPicture
			
			' The picture is kept even when no data provider is given, but then nothing else is
			' set up.
			If moDP Is Nothing Then Exit Sub
			
			If Not mbRealLine Then
				' A pitchforkursor is created, not loaded: reset some settings
				If moPCD.GetDefaultSettings(moSettings.GraphType, abySettings) Then
					Call SetDefaultSettings(abySettings)
				Else
					' Without stored defaults only the colour is set, taken from palette entry 23.
					moSettings.nColor = moPCD.Palette(23)
				End If
				moSettings.nPeriod = moDP.Periodicity
				moSettings.nCompression = moDP.Compression
				moSettings.sTPExchange = moDP.TradePeriodPC.Exchange
				
				'we can draw without the real line because the dates are already set: there is not need for a real line or an actual drawing
			ElseIf moSettings.dCenterX <> Date.FromOADate(0) And moSettings.dHighX <> Date.FromOADate(0) And moSettings.dLowX <> Date.FromOADate(0) Then
				' A date equal to Date.FromOADate(0) counts as unset, so all three dates must
				' differ from it; conversion uses the stored timeframe and the across-timeframes
				' flag.
				mfX1 = ConvertDateToTBO(moSettings.dCenterX, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
				mfX2 = ConvertDateToTBO(moSettings.dHighX, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
				mfX3 = ConvertDateToTBO(moSettings.dLowX, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
				
				mfY1 = moSettings.fCenterY
				mfY2 = moSettings.fHighY
				mfY3 = moSettings.fLowY
				
				' Editing mode makes CalculateLines derive the midpoint from points 2 and 3
				' instead of overwriting those points.
				mbEditing = True
				
			Else
				' Not all three dates were saved, so the graph starts over as an unplaced
				' pitchfork on the next click.
				mbRealLine = False
				
			End If
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Sub
	
	''' <summary>
	''' Starts a drag or selects the graph. Returns true, and sets Selected, when the click hits a
	''' handle or a line. With the left button it also records the start state for MouseUp and, on
	''' the first click of a new pitchfork, places point 1.
	''' </summary>
	Public Overrides Function MouseDown( _
	ByVal nButton As enuMouseButtons, _
	ByVal nShift As enuKeyMasks, _
	ByVal fX As Single, _
	ByVal fY As Single, _
	ByVal fOri_X As Single, _
	ByVal fOri_Y As Single, _
	ByVal fWidth As Single, _
	ByVal fHeight As Single) As Boolean
		
		Dim sEL As String = ""
		
		Dim nSelect As enuSelect
		
		Try
			mfOri_X = fOri_X
			mfOri_Y = fOri_Y
			mfWidth = fWidth
			mfHeight = fHeight
			
			If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
			' A drag still open with no MouseUp received is finished first, so its XOR image is
			' erased and its changes are reported.
			If mbMouseIn Then
				Call MouseUp(nButton, nShift, fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
				mbMouseIn = False
			End If
			
			' The hit test uses positions from the last Draw and runs before mbRealLine changes,
			' so the first click of a new pitchfork yields the midpoint mode.
			nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight)
			
			If (CInt(nButton) And enuMouseButtons.enuLeftButton) <> 0 Then
				' begin interactive part:  get original values
				mfX1Orig = mfX1
				mfX2Orig = mfX2
				mfY1Orig = mfY1
				mfY2Orig = mfY2
				mfX3Orig = mfX3
				mfY3Orig = mfY3
				
				' set selection mode
				mnSelect = nSelect
				' Only a hit starts a drag; a click that misses leaves mbMouseIn false, so
				' MouseMove and MouseUp then do nothing.
				mbMouseIn = (mnSelect <> enuSelect.enuSelectNone)
				' begin dragging
				mfX = moPCD.XDevToUser(fX, mlScale)
				mfY = moPCD.YDevToUser(fY, mlScale)
				
				' On the very first click, point 1 and the midpoint both start at the click, and
				' Draw paints nothing until the midpoint moves away.
				If Not mbRealLine Then
					mbRealLine = True
					mfX1 = mfX
					mfMidX = mfX
					mfMidY = mfY
					mfY1 = mfY
				End If
				
				' Until editing begins, the midpoint is re-anchored to each left click.
				If Not mbEditing Then
					mfMidX = mfX
					mfMidY = mfY
				End If
			End If
			
			' The Selected setter repaints the handles only when the value actually changes.
			MouseDown = (nSelect <> enuSelect.enuSelectNone)
			Selected = (nSelect <> enuSelect.enuSelectNone)
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Function
	
	''' <summary>
	''' Handles dragging and returns true while mbMouseIn is set; otherwise it returns false and
	''' draws nothing.
	''' </summary>
	Public Overrides Function MouseMove( _
	ByVal nButton As enuMouseButtons, _
	ByVal nShift As enuKeyMasks, _
	ByVal fX As Single, _
	ByVal fY As Single, _
	ByVal fOri_X As Single, _
	ByVal fOri_Y As Single, _
	ByVal fWidth As Single, _
	ByVal fHeight As Single) As Boolean
		
		Dim sEL As String = ""
		
		Dim fNewX As Single
		Dim fNewY As Single
		Dim bMagnet As Boolean
		
		Try
			If mbMouseIn And Not moPCD Is Nothing And Not moDP Is Nothing Then
				'erase old setting
				MouseMove = True
				' With the XOR pen still active, this paints over the previous image and removes
				' it.
				Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
				
				' adjust coordinates
				bMagnet = moPCD.PriceMagnet And (mnSelect = enuSelect.enuSelectPoint1 Or mnSelect = enuSelect.enuSelectPoint2 Or mnSelect = enuSelect.enuSelectPoint3)
				' The price magnet applies only when a single point is dragged, not for the
				' midpoint or a whole-figure move; PointDevToUser writes the converted position
				' into fNewX and fNewY.
				moPCD.PointDevToUser(fX, fY, fNewX, fNewY, bMagnet, mlScale)
				
				Select Case mnSelect
					
					Case enuSelect.enuSelectPoint1
						' move point 1 only
						mfX1 = fNewX
						mfY1 = fNewY
					Case enuSelect.enuSelectPoint2
						' move point 2 only
						mfX2 = fNewX
						mfY2 = fNewY
					Case enuSelect.enuSelectPoint3
						' move point 3 only
						mfX3 = fNewX
						mfY3 = fNewY
					Case enuSelect.enuSelectPointMid
						' Midpoint drags happen only during creation; points 2 and 3 follow the
						' midpoint in CalculateLines.
						mfMidX = fNewX
						mfMidY = fNewY
						
					' Translates by the movement since the last event: from anchor (10, 100) to
					' (12, 105), every point moves by +2 in x and +5 in y. The midpoint is not
					' shifted here because in editing mode CalculateLines recomputes it from
					' points 2 and 3.
					Case enuSelect.enuSelectAll
						' move all points
						mfX1 = mfX1 + (fNewX - mfX)
						mfY1 = mfY1 + (fNewY - mfY)
						mfX2 = mfX2 + (fNewX - mfX)
						mfY2 = mfY2 + (fNewY - mfY)
						mfX3 = mfX3 + (fNewX - mfX)
						mfY3 = mfY3 + (fNewY - mfY)
				End Select
				
				' The new position becomes the anchor for the next event, so each delta counts
				' only once.
				mfX = fNewX
				mfY = fNewY
				
				' redraw
				Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
			End If
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Function
	
	''' <summary>
	''' Ends a drag. It erases the XOR image, rounds the x of points 1 and 2, paints the final
	''' figure with the normal pen and switches to editing mode. GraphChange is raised if any
	''' coordinate differs from the MouseDown snapshot, and the return value is true only when a
	''' drag was open.
	''' </summary>
	Public Overrides Function MouseUp( _
	ByVal nButton As enuMouseButtons, _
	ByVal nShift As enuKeyMasks, _
	ByVal fX As Single, _
	ByVal fY As Single, _
	ByVal fOri_X As Single, _
	ByVal fOri_Y As Single, _
	ByVal fWidth As Single, _
	ByVal fHeight As Single) As Boolean
		
		Dim sEL As String = ""
		
		Try
			If mbMouseIn And Not moPCD Is Nothing And Not moDP Is Nothing Then
				' erase old graph
				Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
				' Cleared between the two paints, so the erase uses XOR and the final paint uses
				' the copy pen.
				mbMouseIn = False
				
				' Rounding happens before the comparison below, so dragging point 1's x from 10 to
				' 10.4 and nothing else rounds back to 10 and raises no change.
				mfX1 = Math.Round(mfX1)
				mfX2 = Math.Round(mfX2)
				
				' draw new graph
				Call Draw(mfOri_X, mfOri_Y, mfWidth, mfHeight, 0, 0)
				
				mnSelect = enuSelect.enuSelectNone
				' From here on the midpoint is derived from points 2 and 3, which also holds when
				' this call ends the creation drag.
				mbEditing = True
				
				If mfX1Orig <> mfX1 Or mfX2Orig <> mfX2 Or mfY1Orig <> mfY1 Or mfY2Orig <> mfY2 Or mfX3Orig <> mfX3 Or mfY3Orig <> mfY3 Then
					moPCD.GraphChange(Me)
				End If
				MouseUp = True
			End If
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Function
	
	Public Overrides ReadOnly Property Name() As String
		Get
			Dim sEL As String = ""
			
			Try
				' The label combines the class name with the data provider's symbol.
				Name = "CDrawPitchfork: " & CStr(IIf(moDP Is Nothing, "", moDP.Symbol))
			Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
			End Try
		End Get
	End Property
	
	Public Overrides Property Selected() As Boolean
		Get
			Dim sEL As String = ""
			
			Try
				Selected = mbSelected
			Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
			End Try
		End Get
		Set(ByVal Value As Boolean)
			' Only a change repaints the handles, through DrawSelection in the current pen mode.
			Dim bChanged As Boolean
			
			bChanged = (mbSelected <> Value)
			mbSelected = Value
			
			If bChanged Then
				Call DrawSelection()
			End If
		End Set
	End Property
	
	''' <summary>
	''' Applies one property value. Incoming x values are dates and are converted to offsets only
	''' when a data provider exists, while y values are stored as given. Only a change of the
	''' across-timeframes flag raises GraphChange, and bar width and dash scale are accepted and
	''' ignored.
	''' </summary>
	Public Overrides Sub SetProperties(ByVal nPropId As Short, ByVal Value As Object)
		Dim sEL As String = ""
		
		Dim bChanged As Boolean
		
		Try
			' Set the property
			Select Case nPropId
				Case enuPropLineStyle
					moSettings.nStyle = CInt(Value)
					
				Case enuPropWidth
					moSettings.nWidth = CShort(Value)
					
				Case enuPropColor
					moSettings.nColor = CInt(Value)
					
				Case enuPropP1x
					If Not moDP Is Nothing Then
						mfX1 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					End If
				Case enuPropP2x
					If Not moDP Is Nothing Then
						mfX2 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					End If
				Case enuPropP3x
					If Not moDP Is Nothing Then
						mfX3 = ConvertDateToTBO(CDate(Value), moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					End If
					
				Case enuPropP1y
					mfY1 = CSng(Value)
				Case enuPropP2y
					mfY2 = CSng(Value)
				Case enuPropP3y
					mfY3 = CSng(Value)
					
				Case enuPropTag
					moSettings.lTag = CInt(Value)
					
				Case enuPropGraphType
					
					moSettings.GraphType = CType(CInt(Value), enuGraphType)
					
				Case enuPropChartZone
					
					moSettings.nChartZone = CType(CInt(Value), enuPCDChartZone)
					
				Case enuPropPeriodicity
					moSettings.nPeriod = CType(CInt(Value), enuPeriodicity)
					
				Case enuPropCompression
					moSettings.nCompression = CShort(Value)
					
				Case enuPropExchange
					moSettings.sTPExchange = CStr(Value)
					
				Case enuPropShowAcrossTimeframes
					moSettings.bShowAcrossTimeframes = CBool(Value)
					bChanged = True
					
				Case enuPropBarWidth
					' is not used for pitchforks
					
				Case enuPropLineDashScale
					' is not used for pitchforks
					
			End Select
			
			If bChanged And (Not moPCD Is Nothing) Then
				moPCD.GraphChange(Me)
			End If
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Sub
	
	Public Overrides Sub SetSettings(ByVal oValue() As Byte)
		Dim sEL As String = ""
		
		Try
			moSettings.LoadFromBinary(oValue)
			' nRealLine decides below whether saved points are restored.
			mbRealLine = CBool(moSettings.nRealLine)
			
			' Points are rebuilt here only when a provider is already attached and all three dates
			' are set; Initialize performs the same conversion when it runs with a provider.
			' mbEditing is left unchanged.
			If mbRealLine And (Not moDP Is Nothing) Then
				If moSettings.dCenterX <> Date.FromOADate(0) And moSettings.dHighX <> Date.FromOADate(0) And moSettings.dLowX <> Date.FromOADate(0) Then
					mfX1 = ConvertDateToTBO(moSettings.dCenterX, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					mfX2 = ConvertDateToTBO(moSettings.dHighX, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					mfX3 = ConvertDateToTBO(moSettings.dLowX, moDP, moSettings.bShowAcrossTimeframes, moSettings.nPeriod, moSettings.nCompression)
					
					mfY1 = moSettings.fCenterY
					mfY2 = moSettings.fHighY
					mfY3 = moSettings.fLowY
				End If
			End If
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Sub
	
	Public Overrides Sub SetTag(ByVal oValue As Object)
		Dim sEL As String = ""
		
		Try
			' Stored as an integer, the same value GetTag and the tag property return.
			moSettings.lTag = CInt(oValue)
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Sub
	
	Public Overrides ReadOnly Property Type() As enuGraphType
		Get
			Dim sEL As String = ""
			
			Try
				Type = enuGraphType.enuGraphTypePitchfork
			Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
			End Try
		End Get
	End Property
	
	''' <summary>
	''' Reports whether a click at (fX, fY) hits the pitchfork for deletion; nothing is removed
	''' here. With bBoxes false only the four lines count, not the handle boxes on their own. An
	''' unplaced pitchfork reports true for any position, since DoSelection returns the midpoint
	''' mode before testing anything.
	''' </summary>
	Public Overrides Function Delete(ByVal fX As Single, ByVal fY As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single) As Boolean
		
		Dim sEL As String = ""
		
		Dim nSelect As enuSelect
		
		Try
			If moPCD Is Nothing Or moDP Is Nothing Then Exit Function
			
			nSelect = DoSelection(fX, fY, fOri_X, fOri_Y, fWidth, fHeight, False)
			Delete = (nSelect <> enuSelect.enuSelectNone)
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Function
	
	''' <summary>
	''' Opens frmTrendLineSet modally with a translated pitchfork title, returns the dialog's
	''' SettingsChanged flag and disposes the form afterwards.
	''' </summary>
	Public Overrides Function DoSettings(ByVal oParent As Object) As Boolean
		Dim sEL As String = ""
		
		Try
			Dim oSettings As frmTrendLineSet = New frmTrendLineSet
			
			oSettings.Initialize(Me, moPCD)
			oSettings.Text = TL("Andrew's Pitchfork Study Settings")
			
			oSettings.ShowDialog()
			
			DoSettings = oSettings.SettingsChanged
			oSettings.Dispose()
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Function
	
	''' <summary>
	''' True only when a data provider is attached, the graph is not selected, and some x is zero or
	''' less or two points coincide. For example, mfX1 = 0 makes it empty, while the same points
	''' with no provider attached do not; GetSettings saves nothing for an empty graph.
	''' </summary>
	Public Overrides ReadOnly Property IsEmpty() As Boolean
		Get
			Dim sEL As String = ""
			
			Try
				IsEmpty = Not (moDP Is Nothing) And (Not mbSelected) And (mfX1 <= 0 Or mfX2 <= 0 Or mfX3 <= 0 Or mfX1 = mfX2 And mfY1 = mfY2 Or mfX2 = mfX3 And mfY2 = mfY3 Or mfX1 = mfX3 And mfY1 = mfY3)
			Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
			End Try
		End Get
	End Property
	
	''' <summary>
	''' Decides from the saved dates and prices whether the pitchfork still belongs on a view
	''' spanning dMinX to dMaxX and the rectangle (fX1, fY1)-(fX2, fY2). It is kept when any point
	''' lies in the rectangle, or when the segment between points 2 and 3 crosses it; in that case
	''' the saved high and low ends are moved to the crossing points while the coordinate fields
	''' stay untouched. An exception caught by the filter leaves the result false.
	''' </summary>
	Public Overrides Function IsOutdated(ByVal oDP As COTDPBase, ByVal dMinX As Date, ByVal dMaxX As Date, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Boolean
		Dim sEL As String = ""
		
		Dim bPoint1In, bPoint2In, bPoint3In As Boolean
		Dim udtPoint1, udtPoint2, udtPoint3 As TypePoint
		Dim udtMin, udtMax, udtIntLow, udtIntHigh As TypePoint
		
		Dim dTemp As Date
		
		Try
			' Swapping lets callers pass the bounds in either order.
			If dMinX > dMaxX Then
				dTemp = dMinX
				dMinX = dMaxX
				dMaxX = dTemp
			End If
			
			With moSettings
				' is one of the line dates out of scope?
				
				If .dCenterX < dMinX Or .dCenterX > dMaxX Or .dHighX < dMinX Or .dHighX > dMaxX Or .dLowX < dMinX Or .dLowX > dMaxX Then
					' yes: the graph is outdated
					IsOutdated = True
					Exit Function
				End If
				
				' are the line points just invalid?
				If .nCompression <= 0 Then
					' A compression of zero or less is treated as invalid data, so the graph is
					' dropped.
					IsOutdated = True
					Exit Function
				End If
				
				' convert line points to currently visible format
				If .bShowAcrossTimeframes Then
					udtPoint1.dX = oDP.ConvertDateToTBO(.dCenterX, oDP.Periodicity, oDP.Compression)
					udtPoint1.dY = .fCenterY
					udtPoint2.dX = oDP.ConvertDateToTBO(.dHighX, oDP.Periodicity, oDP.Compression)
					udtPoint2.dY = .fHighY
					udtPoint3.dX = oDP.ConvertDateToTBO(.dLowX, oDP.Periodicity, oDP.Compression)
					udtPoint3.dY = .fLowY
					
				Else
					udtPoint1.dX = oDP.ConvertDateToTBO(.dCenterX, .nPeriod, .nCompression)
					udtPoint1.dY = .fCenterY
					udtPoint2.dX = oDP.ConvertDateToTBO(.dHighX, .nPeriod, .nCompression)
					udtPoint2.dY = .fHighY
					udtPoint3.dX = oDP.ConvertDateToTBO(.dLowX, .nPeriod, .nCompression)
					udtPoint3.dY = .fLowY
					
				End If
				
				' determine if the line is on the screen
				' the line is on the screen if one of the line points is on the screen
				udtMin.dX = Math.Min(fX1, fX2)
				udtMin.dY = Math.Min(fY1, fY2)
				udtMax.dX = Math.Max(fX1, fX2)
				udtMax.dY = Math.Max(fY1, fY2)
				
				' check if some point(s) are in the bounding rectangle
				bPoint1In = PointInRect(udtPoint1, udtMin, udtMax, True)
				bPoint2In = PointInRect(udtPoint2, udtMin, udtMax, True)
				bPoint3In = PointInRect(udtPoint3, udtMin, udtMax, True)
				' A single point inside the rectangle is enough to keep the graph.
				If bPoint1In Or bPoint2In Or bPoint3In Then
					IsOutdated = False
					Exit Function
				End If
			End With
			
			' are the other points out of the screen
			' check intersections
			If Not IntersectLineRect(udtPoint2, udtPoint3, udtMin, udtMax, udtIntHigh, udtIntLow) Then
				' no intersections, but maybe a line parallel to the price scale
				If moSettings.nPeriod <> oDP.Periodicity OrElse moSettings.nCompression <> oDP.Compression Then
					' yes: keep it
					IsOutdated = False
					Exit Function
				Else
					' no, the line is out of the screen
					IsOutdated = True
					Exit Function
				End If
			Else
				' reset the end point
				With moSettings
					' Intersection x values are rounded with CInt before being converted back to
					' dates, using the same timeframe choice as above.
					If .bShowAcrossTimeframes Then
						.dHighX = oDP.ConvertTBOToDate(CInt(udtIntHigh.dX), oDP.Periodicity, oDP.Compression)
						.dLowX = oDP.ConvertTBOToDate(CInt(udtIntLow.dX), oDP.Periodicity, oDP.Compression)
					Else
						.dHighX = oDP.ConvertTBOToDate(CInt(udtIntHigh.dX), .nPeriod, .nCompression)
						.dLowX = oDP.ConvertTBOToDate(CInt(udtIntLow.dX), .nPeriod, .nCompression)
					End If
					.fHighY = CSng(udtIntHigh.dY)
					.fLowY = CSng(udtIntLow.dY)
				End With
				' TBO and y coordinates are already set
				IsOutdated = False
				Exit Function
			End If
		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sEL)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEL, False)
		End Try
	End Function
	
	' draw the selection coordinates of a line
	Private Sub DrawSelection()
		' Draws 7-by-7-pixel handle boxes (within 3 device units of each point) in the
		' background's highlight colour: at point 1 always, at the midpoint during creation, and
		' at points 2 and 3 in editing mode. Coordinates are converted to device units and
		' DrawScale is set to 0 for that. Line style, width and draw mode are restored afterwards;
		' ForeColor is not.
		Dim fX1 As Single
		Dim fY1 As Single
		Dim fX2 As Single
		Dim fY2 As Single
		Dim fX3 As Single
		Dim fY3 As Single
		Dim fXM As Single
		Dim fYM As Single
		Dim nPCDDm As enuPCDDrawMode
		Dim nPen As enuLineStyle
		Dim nLW As Short
		
		fX1 = moPCD.XUserToDev(mfX1, mlScale)
		fY1 = moPCD.YUserToDev(mfY1, mlScale)
		fX2 = moPCD.XUserToDev(mfX2, mlScale)
		fY2 = moPCD.YUserToDev(mfY2, mlScale)
		fX3 = moPCD.XUserToDev(mfX3, mlScale)
		fY3 = moPCD.YUserToDev(mfY3, mlScale)
		fXM = moPCD.XUserToDev(mfMidX, mlScale)
		fYM = moPCD.YUserToDev(mfMidY, mlScale)
		
		nPCDDm = moPCD.DrawMode
		nPen = moPCD.LineStyle
		nLW = moPCD.LineWidth
		
		' XOR during a drag makes the boxes draw and erase together with the figure.
		If mbMouseIn Then
			moPCD.DrawMode = enuPCDDrawMode.enuDrawXorPen
		Else
			moPCD.DrawMode = enuPCDDrawMode.enuDrawCopyPen
		End If
		
		moPCD.LineStyle = enuLineStyle.enuLineStyleSolid
		moPCD.LineWidth = 1
		moPCD.ForeColor = moSettings.nColor
		moPCD.DrawScale = 0
		
		' draw selection boxes
		moPCD.Line(enuLineFlags.B, fX1 - 3, fY1 - 3, fX1 + 3, fY1 + 3, 0, HighLightColor(moPCD.BackColor))
		If Not mbEditing Then
			moPCD.Line(enuLineFlags.B, fXM - 3, fYM - 3, fXM + 3, fYM + 3, 0, HighLightColor(moPCD.BackColor))
		Else
			moPCD.Line(enuLineFlags.B, fX2 - 3, fY2 - 3, fX2 + 3, fY2 + 3, 0, HighLightColor(moPCD.BackColor))
			moPCD.Line(enuLineFlags.B, fX3 - 3, fY3 - 3, fX3 + 3, fY3 + 3, 0, HighLightColor(moPCD.BackColor))
		End If
		
		moPCD.LineStyle = nPen
		moPCD.LineWidth = nLW
		moPCD.DrawMode = nPCDDm
		
	End Sub
	
	' fill some of of the default settings
	Private Sub SetDefaultSettings(ByRef abySettings() As Byte)
		' Copies only colour, style, width and the across-timeframes flag from the stored default
		' blob; timeframe, exchange and points stay as they are.
		Dim oSettings As CDrawSettingsPitchfork
		
		oSettings = New CDrawSettingsPitchfork
		oSettings.LoadFromBinary(abySettings)
		
		With moSettings
			.nColor = oSettings.nColor
			.nStyle = oSettings.nStyle
			.nWidth = oSettings.nWidth
			.bShowAcrossTimeframes = oSettings.bShowAcrossTimeframes
			
		End With
	End Sub
	
	' check if the line has been clicked on
	' returns the part that has been selected
	' bBoxes optional parameter added for the delete function, so the user can delete a line by simply clicking anywhere on the line
	Private Function DoSelection(ByVal x As Single, ByVal y As Single, ByVal fOri_X As Single, ByVal fOri_Y As Single, ByVal fWidth As Single, ByVal fHeight As Single, Optional ByRef bBoxes As Boolean = True) As enuSelect
		' Hit test in device units against positions from the last Draw. A point outside the plot
		' area gives enuSelectNone. Next come the handle boxes within 3 pixels, where point 1 wins
		' over point 2 and point 2 over point 3 when they overlap. Last come the four lines within
		' 4 pixels, any of which gives enuSelectAll; bBoxes false skips the handle step.
		Dim fX1 As Single
		Dim fY1 As Single
		Dim fX2 As Single
		Dim fY2 As Single
		Dim fX3 As Single
		Dim fY3 As Single
		Dim fMidX As Single
		Dim fMidY As Single
		Dim fYHigh As Single
		Dim fYLow As Single
		Dim fXLast As Single
		Dim fYLast As Single
		
		Dim fX0H As Single
		Dim fY0H As Single
		Dim fX0L As Single
		Dim fY0L As Single
		
		DoSelection = enuSelect.enuSelectNone
		
		' Before point 1 is placed, every click, even one outside the plot area, starts the
		' midpoint drag.
		If Not mbRealLine Then
			DoSelection = enuSelect.enuSelectPointMid
			Exit Function
		End If
		
		fX1 = moPCD.XUserToDev(mfX1, mlScale)
		fY1 = moPCD.YUserToDev(mfY1, mlScale)
		fX2 = moPCD.XUserToDev(mfX2, mlScale)
		fY2 = moPCD.YUserToDev(mfY2, mlScale)
		fX3 = moPCD.XUserToDev(mfX3, mlScale)
		fY3 = moPCD.YUserToDev(mfY3, mlScale)
		fMidX = moPCD.XUserToDev(mfMidX, mlScale)
		fMidY = moPCD.YUserToDev(mfMidY, mlScale)
		' These values come from Draw and CalculateLines, so they describe the figure as last
		' painted.
		fYHigh = moPCD.YUserToDev(mfYH, mlScale)
		fYLow = moPCD.YUserToDev(mfYL, mlScale)
		fXLast = moPCD.XUserToDev(mfLastX, mlScale)
		fYLast = moPCD.YUserToDev(mfLastY, mlScale)
		
		' The rectangle bounds are ordered with Min and Max below, so a negative width or height
		' still works.
		fX0L = fOri_X
		fY0L = fOri_Y
		fX0H = fOri_X + fWidth
		fY0H = fOri_Y + fHeight
		
		' is the point in the graph rectangle
		If Not (x >= Math.Min(fX0L, fX0H) And x <= Math.Max(fX0L, fX0H) And y >= Math.Min(fY0L, fY0H) And y <= Math.Max(fY0L, fY0H)) Then
			Exit Function
		End If
		
		'First check if the user clicked on one of the points
		' is the point above point1?
		If bBoxes And Math.Abs(x - fX1) <= 3 And Math.Abs(y - fY1) <= 3 Then
			DoSelection = enuSelect.enuSelectPoint1
			'Or point2?
		ElseIf bBoxes And Math.Abs(x - fX2) <= 3 And Math.Abs(y - fY2) <= 3 Then
			DoSelection = enuSelect.enuSelectPoint2
			'Or point3?
		ElseIf bBoxes And Math.Abs(x - fX3) <= 3 And Math.Abs(y - fY3) <= 3 Then
			DoSelection = enuSelect.enuSelectPoint3
		Else
			'Now check if the user clicked on one of the lines
			'Check the High connecting line
			If Not (PointOnSegment(x, y, fX3, fY3, fX2, fY2, 4) OrElse PointOnSegment(x, y, fX1, fY1, fXLast, fYLast, 4) OrElse PointOnSegment(x, y, fX2, fY2, fXLast, fYHigh, 4)) Then
				'Now check the Low connection line
				If Not PointOnSegment(x, y, fX3, fY3, fXLast, fYLow, 4) Then
					'Unable to select the graph
					Exit Function
				End If
			End If
			' Reached when the cross segment, the median to (fXLast, fYLast) or either outer line
			' to the edge lies within 4 pixels.
			DoSelection = enuSelect.enuSelectAll
		End If
	End Function
	
	' calculate the coordinates of the lines
	Private Sub CalculateLines(ByRef fYH As Single, ByRef fYL As Single, ByRef fY As Single, ByRef fXH As Single, ByRef fXL As Single, ByRef fX As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
		' Returns in its ByRef arguments the end points of the three parallel lines at the visible
		' edge: (fXH, fYH) for point 2, (fXL, fYL) for point 3 and (fX, fY) for the median. It
		' also sets mfLastX/mfLastY and, depending on the mode, either the midpoint or points 2
		' and 3. All lines share the slope from point 1 to the midpoint.
		Dim fRightMost As Single
		Dim fLeftMost As Single
		Dim fMaxX As Single
		Dim fMinX As Single
		Dim fMidX As Single
		Dim fMidY As Single
		Dim fM As Single
		Dim fB As Single
		
		' calculate the x value at the left and right most point of the graph
		fRightMost = mfOri_X + mfWidth
		' The visible x range in user units comes from the area stored by Draw or MouseDown.
		fLeftMost = mfOri_X
		
		fMaxX = moPCD.XDevToUser(fRightMost, mlScale)
		fMinX = moPCD.XDevToUser(fLeftMost, mlScale)
		
		If mbEditing Then
			'get the mid point coordinates
			fMidX = (mfX2 + mfX3) / 2
			' In editing mode the midpoint is the average of points 2 and 3 and is written back
			' for DrawSelection and DoSelection.
			fMidY = (mfY2 + mfY3) / 2
			' set the first two lines
			mfMidX = fMidX
			mfMidY = fMidY
		Else
			'get the coordinates of the mid point that was set earlier by the AddGraph method of the PCD control
			fMidX = mfMidX
			fMidY = mfMidY
			' set the last two lines by simply copying the first two and leaving the small gap off that the user defined when drawing the pitchfork
			mfX2 = mfMidX
			' During creation both points sit at the midpoint's x and are offset by the user-space
			' height of 20 device pixels above and below it.
			mfX3 = mfMidX
			'calculate a small gap off the midpoint so not to cross the two high/low-lines
			Dim fPriceScaleZero As Single = Math.Abs(moPCD.YDevToUser(20, mlScale) - moPCD.YDevToUser(0, mlScale))  'height of the 20 pixels above 0
			'set the middle line and set the top lines off a small bit to prevent that the lines are laying exactly on eachother
			mfY2 = mfMidY + fPriceScaleZero
			mfY3 = mfMidY - fPriceScaleZero
		End If
		
		' get the derivitave
		fM = TIIf(fMidX - mfX1 = 0, 0, (fMidY - mfY1) / (fMidX - mfX1))
		
		' calculate started from the first coordinate with the lowest value and extend from there to the right most x value
		' to prevent that the pitchfork doesn't stop in the visible part of the graph when scrolled along
		If mfX1 <= fMidX Then
			' The slope is 0 when point 1 and the midpoint share an x. A pitchfork whose point 1
			' lies left of or at the midpoint runs to the right edge, and otherwise to the left
			' edge.
			mfLastX = fMaxX
		Else
			mfLastX = fMinX
		End If
		
		' calculate point-slope equation from derivitave and return the cartesian coordinates
		'from the mid and both other lines
		'high
		fB = mfY2 - fM * mfX2
		' Example: point 1 at (10, 100) with points 2 and 3 at (20, 120) and (20, 110) gives
		' midpoint (20, 115) and slope 1.5; with the right edge at 50, the high line ends at 165,
		' the low line at 155 and the median at 160.
		fXH = mfLastX
		fYH = fM * fXH + fB
		'low
		fB = mfY3 - fM * mfX3
		fXL = mfLastX
		fYL = fM * fXL + fB
		'mid
		fB = mfY1 - fM * mfX1
		mfLastY = fM * mfLastX + fB
		
		' Because the midpoint is the average of points 2 and 3, this average equals mfLastY, so
		' the median ends at (mfLastX, mfLastY) whenever the slope is not forced to 0.
		fX = (fXH + fXL) / 2
		fY = (fYH + fYL) / 2
	End Sub
	''' <summary>
	''' The settings object has to exist before Initialize, SetSettings or any property call, since
	''' those methods dereference moSettings.
	''' </summary>
	Public Sub New()
		moSettings = New CDrawSettingsPitchfork
	End Sub

End Class
