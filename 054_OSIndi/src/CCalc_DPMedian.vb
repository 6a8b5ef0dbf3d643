' Exposes one indicator to a COM host through the CCalculationsBase members: one user parameter (a
' period count) and one Single series named "Median". The host reads the layout through
' NumParameters, ParameterName, NumArrays, ArrayName and ArrayType. It loads the series with
' SetArraySingleData or SingleData and reads it back through ArraySingleData, SingleData and
' ArrayNumRec. Two fields carry the shared state. mnNumPeriods feeds UniqueID, ParameterValue and
' Clone, while mafMedian is replaced by SetArraySingleData, read and written by SingleData, cloned
' by ArraySingleData and cleared by Dispose. Every getter and function wraps its body in a Try
' whose filtered Catch logs through modOTError and then returns the type's default. Setters
' without a Try pass their errors to the caller.
Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' COM-visible indicator with one parameter (index 0) and one Single series (index 0). The two
''' GUIDs are the COM class and interface IDs, so changing either breaks hosts already registered
''' against them.
''' </summary>
<ComClass("40E3E25F-C399-463A-8F7E-319B227A6412", "30892667-866B-493E-9A97-AFBA58167CC6")> Public NotInheritable Class CCalc_DPMedian
	Inherits CCalculationsBase
	Implements IDisposable
	
	''' <summary>
	''' Stored as Short although the parameter interface uses Single. The setter's implicit
	''' conversion rounds to even (14.5 becomes 14, 15.5 becomes 16) and throws OverflowException
	''' outside -32768..32767.
	''' </summary>
	Private mnNumPeriods As Short
	
	''' <summary>
	''' Record count that ArrayNumRec reports for series 0. No member of this class derives it from
	''' the series data.
	''' </summary>
	Private mlNumRec As Integer
	''' <summary>
	''' The Median series. It is Nothing on a new instance, is replaced wholesale by
	''' SetArraySingleData, is changed element by element by the SingleData setter, and is reset to
	''' Nothing by Dispose.
	''' </summary>
	Private mafMedian() As Single
	Private mafMAMedian() As Single
	''' <summary>
	''' Stored exactly as the Term setter receives it, with no range check, and copied into
	''' instances made by Clone.
	''' </summary>
	Private mnTerm As enuTerm
	
	''' <summary>
	''' UniqueID is built from this text, so changing it changes the ID of every instance, whatever
	''' its period count.
	''' </summary>
	Public Overrides ReadOnly Property Name() As String
		Get
			
			' Starts empty and is passed to FilterNativeException with the current exception
			' pointers. Whatever it holds afterwards is appended to the logged stack trace, under
			' the NATIVE EXCEPTION heading.
			Dim sNativeInfo As String = String.Empty
			
			Try
				Name = "Median MovAvg"
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				' This Catch runs only when FilterNativeException returns True. Otherwise the
				' exception leaves the property unhandled. After logging, the property returns
				' whatever its result variable held, which for a String that was never assigned is
				' Nothing.
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
	End Property
	
	
	''' <summary>
	''' Reads mnNumPeriods at call time, so an instance's ID changes every time ParameterValue(0) is
	''' set. A new instance reports "Median MovAvg (0)" until a period count is assigned.
	''' </summary>
	Public Overrides ReadOnly Property UniqueID() As String
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				' Includes the period count so instances with different settings get different
				' IDs, for example "Median MovAvg (14)".
				UniqueID = Name & " (" & mnNumPeriods & ")"
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
	End Property
	
	''' <summary>
	''' The getter follows the logged pattern, but the setter has no Try. Since it is a plain field
	''' store, there is nothing there to throw.
	''' </summary>
	Public Overrides Property Term() As enuTerm
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Term = mnTerm
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As enuTerm)
			
			mnTerm = Value
			
		End Set
	End Property
	
	
	''' <summary>
	''' Must agree with the parameter members: ParameterName, ParameterValue and
	''' ParameterValueDefault each accept only index 0.
	''' </summary>
	Public Overrides ReadOnly Property NumParameters() As Short
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				NumParameters = 1
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
	End Property
	
	
	Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Select Case nIndex
					Case 0
						ParameterName = "Number of Periods"
					Case Else
						' &H80004001 is the COM E_NOTIMPL HRESULT. Only index 0 exists. Any other
						' index is logged through the filter below, and the caller receives
						' Nothing.
						Err.Raise(&H80004001)
						ParameterName = Nothing
				End Select
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
	End Property
	
	
	''' <summary>
	''' Index 0 maps directly to mnNumPeriods. Because get and set are symmetric for that index,
	''' Clone uses the pair to copy the period count.
	''' </summary>
	Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Select Case nIndex
					Case 0
						' Widening Short to Single is exact, so a get followed by a set returns
						' the same period count.
						ParameterValue = mnNumPeriods
					' For any index other than 0, the getter logs E_NOTIMPL and returns 0 when the
					' filter accepts the error.
					Case Else
						Err.Raise(&H80004001)
				End Select
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal fValue As Single)
			
			Select Case nIndex
				Case 0
					' Unlike the getter, this setter has no Try, so a conversion overflow or the
					' not-implemented error reaches the caller directly.
					mnNumPeriods = fValue
				Case Else
					Err.Raise(&H80004001)
			End Select
			
		End Set
	End Property
	
	
	''' <summary>
	''' Only reports the default. Nothing in this class writes it into mnNumPeriods, which stays 0
	''' on a new instance until the host sets ParameterValue(0).
	''' </summary>
	Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Select Case nIndex
					Case 0
						' Default period count offered for parameter 0.
						ParameterValueDefault = 14
					Case Else
						Err.Raise(&H80004001)
				End Select
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
	End Property
	
	
	Public Overrides ReadOnly Property NumArrays() As Short
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				' Every array member below accepts only index 0, matching this count.
				NumArrays = 1
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
	End Property
	
	
	''' <summary>
	''' Index 0 is named "Median". Any other index follows the same E_NOTIMPL path as ParameterName
	''' and returns Nothing once logged.
	''' </summary>
	Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Select Case nArrayIndex
					Case 0
						ArrayName = "Median"
					Case Else
						Err.Raise(&H80004001)
						ArrayName = Nothing
				End Select
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
	End Property
	
	
	Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Select Case nArrayIndex
					Case 0
						' Reports mlNumRec, which is independent of the actual length of
						' mafMedian.
						ArrayNumRec = mlNumRec
					Case Else
						Err.Raise(&H80004001)
				End Select
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
	End Property
	
	
	''' <summary>
	''' Takes an Integer index, whereas ArrayName, ArrayNumRec, SetArraySingleData and SingleData
	''' take Short. Callers passing one index to all of them must keep it within Short range.
	''' </summary>
	Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
		
		Dim sNativeInfo As String = String.Empty
		
		Try
			Select Case nArrayIndex
				Case 0
					ArrayType = enumCalculationArrayType.cat_Single
				Case Else
					' This member throws ArgumentOutOfRangeException rather than the E_NOTIMPL
					' error the other members use. It is still logged through the same filter,
					' after which calc_array_single's enum default is returned.
					Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Function
	
	
	''' <summary>
	''' Each call allocates a new array as long as mafMedian. Reading a long series repeatedly
	''' therefore copies it each time, so a host needing single values may prefer SingleData.
	''' </summary>
	Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
		
		Dim sNativeInfo As String = String.Empty
		
		Try
			Select Case nArrayIndex
				Case 0
					' Calling Clone on a Nothing array would throw, so an unset series is returned
					' as Nothing.
					If mafMedian Is Nothing Then
						ArraySingleData = Nothing
					Else
						' The caller gets its own copy. Writing into the returned array does not
						' change mafMedian.
						ArraySingleData = mafMedian.Clone
					End If
				Case Else
					Err.Raise(&H80004001)
					ArraySingleData = Nothing
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Function
	
	''' <summary>
	''' afData is declared ByRef but is only passed to CopyArray. Whatever CopyArray returns
	''' replaces mafMedian, and the previous series is dropped. mlNumRec is left unchanged, so
	''' ArrayNumRec does not follow the new length.
	''' </summary>
	Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
		
		Dim sNativeInfo As String = String.Empty
		
		Try
			Select Case nArrayIndex
				Case 0
					' Assigning a new array here discards any values written earlier through the
					' SingleData setter.
					mafMedian = CopyArray(afData)
				Case Else
					Err.Raise(&H80004001)
			End Select
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Sub
	
	
	''' <summary>
	''' lRec is used directly as the array subscript, with no offset. For example, SingleData(0, 5)
	''' reads the sixth element of mafMedian.
	''' </summary>
	Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Select Case nArrayIndex
					Case 0
						' If mafMedian is Nothing or lRec is outside its bounds, the exception is
						' logged and the getter returns 0.
						SingleData = mafMedian(lRec)
					Case Else
						Err.Raise(&H80004001)
				End Select
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As Single)
			
			' No Try here: an index or null-array exception from the write goes straight to the
			' caller.
			Select Case nArrayIndex
				Case 0
					' Writes into mafMedian itself, not into a copy, so a later ArraySingleData
					' clone includes the value. The setter cannot extend the array: it changes
					' existing elements only.
					mafMedian(lRec) = Value
				Case Else
					Err.Raise(&H80004001)
			End Select
			
		End Set
	End Property
	
	
	Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
		
		Dim sNativeInfo As String = String.Empty
		
		Try
			' Integer series are not offered. Every integer, date, trend-line and typed-value
			' member raises E_NOTIMPL. Getters log the error and return a default, while setters
			' without a Try pass it to the caller.
			Err.Raise(&H80004001)
			ArrayIntegerData = Nothing
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Function
	
	
	''' <summary>
	''' anData is never read. The call only logs E_NOTIMPL, and the caller's array is left as
	''' passed.
	''' </summary>
	Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
		
		Dim sNativeInfo As String = String.Empty
		
		Try
			Err.Raise(&H80004001)
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Sub
	
	
	Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Err.Raise(&H80004001)
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As Integer)
			
			Err.Raise(&H80004001)
			
		End Set
	End Property
	
	''' <summary>
	''' When the filter accepts the error, the caller receives a default tTrendLine rather than
	''' Nothing, because the return type is a structure in the framework's TrendLine API.
	''' </summary>
	Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
		
		Dim sNativeInfo As String = String.Empty
		
		Try
			Err.Raise(&H80004001)
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Function
	
	
	
	''' <summary>
	''' nData is ByRef but untouched, so the caller's trend-line value comes back unchanged.
	''' </summary>
	Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
		
		Dim sNativeInfo As String = String.Empty
		
		Try
			Err.Raise(&H80004001)
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Sub
	
	
	Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Err.Raise(&H80004001)
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
	End Property
	
	
	Public Overrides Function Clone() As CCalculationsBase
		
		Dim sNativeInfo As String = String.Empty
		
		Try
			Dim oCalc As CCalculationsBase
			
			' The copy carries over only Term and the period count. Its series array starts as
			' Nothing until new data is set.
			oCalc = New CCalc_DPMedian
			oCalc.Term = mnTerm
			' Going through ParameterValue converts Short to Single and back, which is lossless
			' for every Short value.
			oCalc.ParameterValue(0) = ParameterValue(0)
			
			' If construction or the parameter copy throws and the filter accepts the exception,
			' Clone never reaches this assignment and returns Nothing.
			Clone = oCalc
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Function
	
	
	Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)
		
		Dim sNativeInfo As String = String.Empty
		
		Try
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Sub
	
	''' <summary>
	''' None of the ByRef outputs is assigned. Column, box and data arrays and both counts come back
	''' exactly as the caller passed them.
	''' </summary>
	Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
		
		Dim sNativeInfo As String = String.Empty
		
		Try
			Err.Raise(&H80004001)
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Sub
	
	
	''' <summary>
	''' Once the E_NOTIMPL error is logged, the function returns False, and every ByRef argument,
	''' including bSignalOK and the pivot arrays, is left unchanged.
	''' </summary>
	Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
		
		Dim sNativeInfo As String = String.Empty
		
		Try
			Err.Raise(&H80004001)
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Function
	
	
	Public Overrides ReadOnly Property UpdateOrder() As Integer
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				' Fixed value reported to the host for this indicator.
				UpdateOrder = 2
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
	End Property
	
	
	''' <summary>
	''' When the filter accepts the error, the getter returns the default Date value. The setter
	''' raises directly to the caller.
	''' </summary>
	Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Err.Raise(&H80004001)
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal dDate As Date)
			
			Err.Raise(&H80004001)
			
		End Set
	End Property
	
	
	Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
		
		Dim sNativeInfo As String = String.Empty
		
		Try
			Err.Raise(&H80004001)
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Sub
	
	
	''' <summary>
	''' The result is Nothing after logging, the same outcome the explicit assignment would give.
	''' </summary>
	Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
		
		Dim sNativeInfo As String = String.Empty
		
		Try
			Err.Raise(&H80004001)
			ArrayDateData = Nothing
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Function
	
	''' <summary>
	''' nParam is never examined, so every index gets the same E_NOTIMPL. The getter yields Nothing
	''' for String, and the setter passes the error to the caller.
	''' </summary>
	Public Overrides Property StringValue(ByVal nParam As Integer) As String
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Err.Raise(&H80004001)
				StringValue = Nothing
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As String)
			
			Err.Raise(&H80004001)
			
		End Set
	End Property
	
	
	''' <summary>
	''' With nothing assigned, a logged call to this getter returns False.
	''' </summary>
	Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Err.Raise(&H80004001)
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As Boolean)
			
			Err.Raise(&H80004001)
			
		End Set
	End Property
	
	
	''' <summary>
	''' A logged call to this getter returns the default Date value, since nothing is assigned.
	''' </summary>
	Public Overrides Property DateValue(ByVal nParam As Integer) As Date
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Err.Raise(&H80004001)
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As Date)
			
			Err.Raise(&H80004001)
			
		End Set
	End Property
	
	
	''' <summary>
	''' A logged call to this getter returns 0.0.
	''' </summary>
	Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
		Get
			
			Dim sNativeInfo As String = String.Empty
			
			Try
				Err.Raise(&H80004001)
			Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
			
		End Get
		Set(ByVal Value As Double)
			
			Err.Raise(&H80004001)
			
		End Set
	End Property
	
	''' <summary>
	''' mnNumPeriods, mnTerm and mlNumRec are left intact. Name, UniqueID, ParameterValue and Clone
	''' therefore still work after Dispose, and SetArraySingleData can load a new series into the
	''' same instance.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		
		Dim sNativeInfo As String = String.Empty
		
		Try
			' Only drops array references, so calling Dispose twice is harmless. Afterwards
			' ArraySingleData returns Nothing and SingleData logs an error and returns 0.
			mafMedian = Nothing
			mafMAMedian = Nothing
		Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
		
	End Sub
End Class
