' Holds the state of one dynamic genetic-algorithm run split into a long side and a short side: a
' CGeneticAlgorithm and an array of CChromosome rules for each side, three dates bounding data
' collection and analysis, and a trained flag per side. The class does no work of its own, so
' callers set and read everything through the properties. Nothing ties the fields together, so
' replacing a side's GA or rules leaves its trained flag as it was. Each getter wraps its read in
' the project's native-exception filter and logs through LogError, while setters assign directly.
Imports EldeLin

Public Class CDynamicGA
	'-----------------------------------------------------------------------------------------------------------------------------------------------------
	'	DESCRIPTION: 	This class will create a dynamic GA that will make decisions on whether the Genes have value (e.g. we want to trade with just 
	'	a RS and RV and ignore MA5, RV5, MA20, etc), and how many genes we want to trade with (2, 3, 4, 5 genes, etc).

	'------------------------------------------------------------------------------------------------------------------------------------------------------
	'	CDynamicGA Member Variables
	'------------------------------------------------------------------------------------------------------------------------------------------------------
	Private oLongGA As CGeneticAlgorithm
	Private oShortGA As CGeneticAlgorithm
	''' <summary>
	''' The rule arrays are held by reference: LongRules and ShortRules hand out and accept this
	''' same array object, so a caller that edits an element changes what this object holds.
	''' </summary>
	Private anLongRules() As CChromosome
	Private anShortRules() As CChromosome

	''' <summary>
	''' All three dates start as Date's default value until set, and no order between them is
	''' checked here.
	''' </summary>
	Private dStartDataCollection As Date
	Private dEndDataCollection As Date
	Private dEndAnalysis As Date
	''' <summary>
	''' Both flags start False and change only through the TrainedLong and TrainedShort setters.
	''' </summary>
	Private bTrainedLong As Boolean
	Private bTrainedShort As Boolean


	'------------------------------------------------------------------------------------------------------------------------------------------------------
	'	CDynamicGA Properties
	'------------------------------------------------------------------------------------------------------------------------------------------------------
	Public Property LongGA() As CGeneticAlgorithm
		Get
			' sProcedure is handed to FilterNativeException and then appended after the
			' native-stack heading in the log text; if the filter takes the exception, the getter
			' returns its type's default, here Nothing.
			Dim sProcedure As String = ""
			Try
				LongGA = oLongGA
			Catch excep As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcedure)
				LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcedure, False)
			End Try
		End Get
		Set(ByVal Value As CGeneticAlgorithm)
			' Assigning a new GA does not reset TrainedLong, so callers must keep the two in step.
			oLongGA = Value
		End Set
	End Property
	Public Property ShortGA() As CGeneticAlgorithm
		Get
			Dim sProcedure As String = ""
			Try
				ShortGA = oShortGA
			Catch excep As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcedure)
				LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcedure, False)
			End Try
		End Get
		Set(ByVal Value As CGeneticAlgorithm)
			oShortGA = Value
		End Set
	End Property
	Public Property LongRules() As CChromosome()
		Get
			Dim sProcedure As String = ""
			Try
				' Returns the stored array itself, not a copy, so the caller shares it with this
				' object.
				LongRules = anLongRules
			Catch excep As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcedure)
				LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcedure, False)
			End Try
		End Get
		Set(ByVal Value As CChromosome())
			anLongRules = Value
		End Set
	End Property
	Public Property ShortRules() As CChromosome()
		Get
			Dim sProcedure As String = ""
			Try
				ShortRules = anShortRules
			Catch excep As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcedure)
				LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcedure, False)
			End Try
		End Get
		Set(ByVal Value As CChromosome())
			anShortRules = Value
		End Set
	End Property
	Public Property StartDataCollection() As Date
		Get
			Dim sProcedure As String = ""
			Try
				' Yields Date's default value if the field was never set.
				StartDataCollection = dStartDataCollection
			Catch excep As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcedure)
				LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcedure, False)
			End Try
		End Get
		Set(ByVal Value As Date)
			dStartDataCollection = Value
		End Set
	End Property
	Public Property EndDataCollection() As Date
		Get
			Dim sProcedure As String = ""
			Try
				EndDataCollection = dEndDataCollection
			Catch excep As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcedure)
				LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcedure, False)
			End Try
		End Get
		Set(ByVal Value As Date)
			dEndDataCollection = Value
		End Set
	End Property
	Public Property EndAnalysis() As Date
		Get
			Dim sProcedure As String = ""
			Try
				EndAnalysis = dEndAnalysis
			Catch excep As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcedure)
				LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcedure, False)
			End Try
		End Get
		Set(ByVal Value As Date)
			dEndAnalysis = Value
		End Set
	End Property
	Public Property TrainedLong() As Boolean
		Get
			Dim sProcedure As String = ""
			Try
				' Reports only what a caller stored last; nothing in this class sets it when
				' training happens.
				TrainedLong = bTrainedLong
			Catch excep As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcedure)
				LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcedure, False)
			End Try
		End Get
		Set(ByVal Value As Boolean)
			bTrainedLong = Value
		End Set
	End Property
	Public Property TrainedShort() As Boolean
		Get
			Dim sProcedure As String = ""
			Try
				TrainedShort = bTrainedShort
			Catch excep As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcedure)
				LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcedure, False)
			End Try
		End Get
		Set(ByVal Value As Boolean)
			bTrainedShort = Value
		End Set
	End Property

End Class
