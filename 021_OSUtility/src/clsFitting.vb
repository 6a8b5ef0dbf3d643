Imports EldeLin

#Region "CRegression class"

Public Class CRegression

	' Polynomial fitting by the least square method.


	Private mnA As Integer
	Private mnB As Integer
	Private mnC As Integer
	Private mnD As Integer
	Private mnE As Integer
	Private mnG As Integer

	Private mnNumPoints As Integer
	Private mnNumCoefs As Integer
	Private mnIterations As Integer
	Private mnPOW As Integer

	Private mdError1 As Double
	Private mdError2 As Double
	Private mdTotal As Double
	Private mdValue As Double
	Private mdRange As Double
	Private madCoef() As Double

	Private madXData() As Single
	Private madYData() As Single

	Private Const RANGE As Integer = 16
	Private Const PRECISION As Integer = 32
	Private Const ITERATIONS As Integer = 1000

	' -- General procedures --

	Public Sub Initialize(ByVal adXData() As Single, ByVal adYData() As Single, ByVal nPolynomialOrder As Integer)

		Dim sNative As String
		sNative = String.Empty
		Dim nCoef As Integer

		Try

			madXData = adXData
			madYData = adYData

			mdRange = RANGE ^ 2
			mdValue = mdRange
			mnPOW = 48

			mnNumCoefs = nPolynomialOrder + 1 'm+1
			mnIterations = ITERATIONS
			mnNumPoints = adYData.Length 'N

			ReDim madCoef(mnNumCoefs - 1)


			For nCoef = 0 To mnNumCoefs - 1  ''Ver 1.1.60 BUG never indexed madCoef(0)
				madCoef(nCoef) = 1.5
			Next

		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
		End Try

	End Sub


	Private Function f(ByVal nX As Integer) As Double

		f = 0
		For mnE = 0 To mnNumCoefs - 1
			f = f + madCoef(mnE) * madXData(nX) ^ mnE
		Next

	End Function


	Public Function Output(ByVal fX As Single) As Double

		Dim sNative As String
		sNative = String.Empty

		Try

			Dim d As Double
			d = 0
			For mnE = 0 To mnNumCoefs - 1
				d = d + madCoef(mnE) * fX ^ mnE
			Next

			Output = d

		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
		End Try

	End Function

	Public Sub CalculateRegression()

		Dim sNative As String
		sNative = String.Empty

		Try
			For mnA = 0 To mnIterations - 1

				For mnB = 1 To mnNumCoefs

					For mnC = 0 To mnPOW - 1
						mdError1 = 0
						madCoef(mnNumCoefs - mnB) = madCoef(mnNumCoefs - mnB) + mdRange

						For mnD = 0 To mnNumPoints - 1
							mdError1 = mdError1 + (f(mnD) - madYData(mnD)) ^ 2
						Next

						mdError2 = 0
						madCoef(mnNumCoefs - mnB) = madCoef(mnNumCoefs - mnB) - (mdRange + mdRange)

						For mnD = 0 To mnNumPoints - 1
							mdError2 = mdError2 + (f(mnD) - madYData(mnD)) ^ 2
						Next

						If mdError1 < mdError2 Then _
							madCoef(mnNumCoefs - mnB) = madCoef(mnNumCoefs - mnB) + (mdRange + mdRange)

						mdRange = mdRange / 2
					Next

					mdRange = mdValue
				Next

			Next

		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
		End Try

	End Sub

End Class
#End Region


#Region "CScaling class"

Public Class CScaling

	Public Shared Sub ConvertCoordinates(ByVal tScale As TypeUserScale, ByVal bFromUserCoordinates As Boolean, ByVal fFromX As Single, ByVal fFromY As Single, ByRef fToX As Single, ByRef fToY As Single)

		'---------------------------------------------------------------------------------------
		' PROCEDURE:	ConvertCoordinates
		' DESCRIPTION:	This conversion procedure translates x, y co-ordinates from a datapoint or
		'				mouse-position into pixels, and viceversa.
		' PARAMETERS:	TypeUserScale - contains the conversion info
		'				bFromUserCoordinates - True when converting from User-Coordinate to Device-Pixels
		'				fFromX, fFromY - contain the coordinates to be converted
		'				fToX, fToY - will contain the coordinates after conversion
		' --------------------------------------------------------------------------------------
		'---------------------------------------------------------------------------------------
		' MODIFICATION HISTORY
		'===================
		' 1. [2002-10-29]	Procedure has been tested on involved functionality. For the
		'						involved functionality the procedure behaves correctly.
		'
		' LOG FILE:
		'----------
		' reference the change history file Change_History.csv or the VSS log file
		'---------------------------------------------------------------------------------------

		Dim sNative As String
		sNative = String.Empty

		Try

			If bFromUserCoordinates Then
				'--- Convert from User-Coordinates To Device-Units (pixels)
				ScaleCoordinates(tScale.tUserScale, tScale.bLogScale, tScale.tDevScale, False, fFromX, fFromY, fToX, fToY)
			Else
				'--- Convert from Device-Units (pixels) To User-Coordinates
				ScaleCoordinates(tScale.tDevScale, False, tScale.tUserScale, tScale.bLogScale, fFromX, fFromY, fToX, fToY)
			End If

		Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sNative)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNative, False)
		End Try

	End Sub

	Private Shared Sub ScaleCoordinates(ByRef tFromScale As tScale, ByVal bFromScaleIsLog As Boolean, ByRef tToScale As tScale, ByVal bToScaleIsLog As Boolean, ByVal fFromX As Single, ByVal fFromY As Single, ByRef fToX As Single, ByRef fToY As Single)
		'---------------------------------------------------------------------------------------
		' PROCEDURE:	ScaleCoordinates
		' DESCRIPTION:	This procedure tests if the source or destination scale is log-base or
		'				linair
		' PARAMETERS:	tFromScale - source User- or Device-Unit-scale to be converted
		'				tToScale - destination User- or Device-Unit-scale
		'				fFromX, fFromY - contain the coordinates to be converted
		'				fToX, fToY - will contain the coordinates after conversion
		' --------------------------------------------------------------------------------------
		'---------------------------------------------------------------------------------------
		' MODIFICATION HISTORY
		'===================
		' 1. [2002-10-29]	Procedure has been tested on involved functionality. For the
		'						involved functionality the procedure behaves correctly.
		'
		' LOG FILE:
		'----------
		' reference the change history file Change_History.csv or the VSS log file
		'---------------------------------------------------------------------------------------

		If bToScaleIsLog Then
			'convert to log-base
			ScaleLogCoordinates(True, tFromScale, tToScale, fFromX, fFromY, fToX, fToY)
		ElseIf bFromScaleIsLog Then
			'convert from log-base
			ScaleLogCoordinates(False, tFromScale, tToScale, fFromX, fFromY, fToX, fToY)
		Else
			'convert lineair
			ScaleLineairCoordinates(tFromScale, tToScale, fFromX, fFromY, fToX, fToY)
		End If

	End Sub

	Private Shared Sub ScaleLineairCoordinates(ByRef tFromScale As tScale, ByRef tToScale As tScale, ByVal fFromX As Single, ByVal fFromY As Single, ByRef fToX As Single, ByRef fToY As Single)
		'---------------------------------------------------------------------------------------
		' PROCEDURE:	ScaleLineairCoordinates
		' DESCRIPTION:	This procedure scales x,y coordinates from one lineair unit-coordinate
		'				system to another. It checks for the source scale height to be different then
		'				zero and if so it can do the mathematics to calculate the destination x,y coordinates.
		' PARAMETERS:	tFromScale - source User- or Device-Unit-scale to be converted
		'				tToScale - destination User- or Device-Unit-scale
		'				fFromX, fFromY - contain the coordinates/point to be converted
		'				fToX, fToY - will contain the coordinates/point after conversion
		' --------------------------------------------------------------------------------------
		'---------------------------------------------------------------------------------------
		' MODIFICATION HISTORY
		'===================
		' 1. [2002-10-28]	Procedure has been tested on involved functionality. For the
		'						involved functionality the procedure behaves correctly.
		'
		' LOG FILE:
		'----------
		' reference the change history file Change_History.csv or the VSS log file
		'---------------------------------------------------------------------------------------

		' --- If Width or Height is zero, we can't compute --> fToX and fToY are set to zero
		' Bug - ver 1.0.55.3 when performing a one point calibration, the scale can have a height of 0! This is also a valid scale!
		' fix the above bug by removing the validation on ToScale height
		If (tFromScale.fWidth = 0.0 Or tFromScale.fHeight = 0.0) Then
			fToX = 0.0
			fToY = 0.0
			Exit Sub
		End If

		'--- Convert XY coordinate
		fToX = tToScale.fOriginX + (fFromX - tFromScale.fOriginX) * (tToScale.fWidth / tFromScale.fWidth)
		fToY = tToScale.fOriginY + (fFromY - tFromScale.fOriginY) * (tToScale.fHeight / tFromScale.fHeight)

	End Sub

	Private Shared Sub ScaleLogCoordinates(ByVal bInverseLog As Boolean, ByRef tFromScale As tScale, ByRef tToScale As tScale, ByVal fFromX As Single, ByVal fFromY As Single, ByRef fToX As Single, ByRef fToY As Single)
		'---------------------------------------------------------------------------------------
		' PROCEDURE:	ScaleLogCoordinates
		' DESCRIPTION:	This procedure scales x,y coordinates from one logariythmic unit-coordinate
		'				system to another. It checks for the source scale height to be different then
		'				zero and if so it can do the mathematics to calculate the destination x,y coordinates.
		'				Furthermore the procedure adapts the origin of the source or the destination
		'				to less then 1. Log(0) is not defined and therefore the lowest limit is set to
		'				an arbitrary small number larger then zero. This presents a problem when adjusting
		'				the origin of the log-scale, therefore all data is shifted by a constant, which
		'				constant will be added to the result Y-value after calculation.
		' PARAMETERS:	bInverseLog - will match Exp(temp value) if transforming log values to real scale
		'				tFromScale - source User- or Device-Unit-scale to be converted
		'				tToScale - destination User- or Device-Unit-scale
		'				fFromX, fFromY - contain the coordinates/point to be converted
		'				fToX, fToY - will contain the coordinates/point after conversion
		' --------------------------------------------------------------------------------------
		'---------------------------------------------------------------------------------------
		' MODIFICATION HISTORY
		'===================
		' 1. [2002-10-28]	Procedure has been tested on involved functionality. For the
		'						involved functionality the procedure behaves correctly.
		'
		' LOG FILE:
		'----------
		' reference the change history file Change_History.csv or the VSS log file
		'---------------------------------------------------------------------------------------

		Dim fShift As Single
		Dim fToOriginY As Single
		Dim fTemp As Single
		Dim fFromOriginY As Single

		' --- If Width or Height is zero, we can't compute  --> fToX and fToY are set to zero
		If (tFromScale.fWidth = 0.0 Or tFromScale.fHeight = 0.0) Then
			fToX = 0.0
			fToY = 0.0
			Exit Sub
		End If

		fToX = tToScale.fOriginX + (fFromX - tFromScale.fOriginX) * (tToScale.fWidth / tFromScale.fWidth)

		'--- Determine shift value. Hence Log(0) is not defined, a small constant "1" is substracted from all data points
		' so the minimum limit will be one. Log(1) = 0, so the zero point must be shifted upwards over this certain constant value.
		' This will shift the entire log-scale a small constant and therefore this constant will be added to the result Y-value.
		' Note that the log-base will not be shifted the same, using an instersect theorem will give the corresponding log-base equivalent.
		' This constant value (fShift) will be different for the destination and source scale influencing to "fToOriginY" value
		' because the zero point must be re-adjusted after scaling and the "fFromOriginY" for the same reason.

		fToOriginY = tToScale.fOriginY
		If tToScale.fOriginY < 1 Then
			fShift = 1 - tToScale.fOriginY
			fToOriginY = 1
		End If
		If (fToOriginY + tToScale.fHeight < 1) Then
			fShift = fShift + Math.Abs(tToScale.fHeight)
			fToOriginY = fToOriginY + Math.Abs(tToScale.fHeight)
		End If

		fFromOriginY = tFromScale.fOriginY
		If tFromScale.fOriginY < 1 Then
			fFromY = fFromY + 1 - tFromScale.fOriginY
			fFromOriginY = 1
		End If
		If (fFromOriginY + tFromScale.fHeight < 1) Then
			fFromY = fFromY + Math.Abs(tFromScale.fHeight)
			fFromOriginY = fFromOriginY + Math.Abs(tFromScale.fHeight)
		End If

		'--- Convert LogBase Y-Coordinate
		'( log(y)/log(b) = B' + (A' - B')*(C - C1)/(C2 - C1), with B the logbase, A Y-axis, C X-axis and the primes denote the "from"/"to" components)
		' if inner or outer parameters of "log" function is zero, then "log" function is undefined
		' tFromScale.fHeight can not be zero, this is handled at start of this procedure.

		If bInverseLog Then
			'---convert log-valuesy into real value: y = Exp(log(y)), with log(y) the temp value
			' Log(C) = B' + (Log(A') - Log(B'))*(X-X1)/(X2 - X1)
			fTemp = Math.Log(Math.Abs(fToOriginY)) + (Math.Log(Math.Abs(fToOriginY + tToScale.fHeight)) - Math.Log(Math.Abs(fToOriginY))) * (fFromY - fFromOriginY) / tFromScale.fHeight
			If fTemp > 85 Then
				fToY = 1.0E+38F
			ElseIf fTemp < -95 Then
				fToY = 0.0
			Else
				fToY = Math.Exp(fTemp)
			End If
		Else
			' --- In case there is an offset of the graph area's originYpoint then avoid that zero datapoints
			' are converted to a negative log value. It may not be assumed that the originYpoint is zero.
			If fFromY = 0 And tFromScale.fHeight >= 0 Then
				fFromY = fFromOriginY
			ElseIf fFromY = 0 And tFromScale.fHeight < 0 Then
				fFromY = fFromOriginY + tFromScale.fHeight
			End If

			' already checked that: tFromScale.fHeight <> 0 AND If fFromY <> 0 then Log(fFromY) <> 0
			fToY = (fToOriginY + (Math.Log(Math.Abs(fFromY)) - Math.Log(Math.Abs(fFromOriginY))) * tToScale.fHeight / (Math.Log(Math.Abs(fFromOriginY + tFromScale.fHeight)) - Math.Log(Math.Abs(fFromOriginY))))
		End If

		fToY = fToY - fShift                     'Shift the entire log scale as compensation for handling invalid lowest boundary limit Log(0)

	End Sub

End Class
#End Region
