Option Explicit On
Option Strict On

''' <summary>
''' Maps condition text to its numeric ConditionIndex in the ConditionInfo table of the Results
''' database and back. New text is added on first use, and index-to-text lookups are cached in
''' mcolConditions.
''' </summary>
Public Class CConditionManager

	' constants for table names
	Const CONDITION_INFO_TABLE As String = "ConditionInfo"

	' constants for index names
	Const INDEX_SEEK_INFO As String = "_SEEK_CONDITIONS"
	''' <summary>
	''' Index and query names are formed as table name plus suffix. For example, "ConditionInfo"
	''' &amp; "_SEEK_INDEX" gives "ConditionInfo_SEEK_INDEX", so renaming the table constant also
	''' renames every index and query looked up.
	''' </summary>
	Const INDEX_SEEK_INDEX As String = "_SEEK_INDEX"

	' constants for query def names
	Const QUERYDEF_INSERT As String = "_INSERT_CONDITION"
	Const QUERYDEF_DELETE As String = "_DELETE_CONDITION"

	Private moDBResults As DAO.Database			' points to the Results DB
	Private msCondition As String						' contains a composite string representation of the condition
	Private mnConditionIndex As Integer				' index of the condition in the ConditionInfo table
	Private mcolConditions As SortedList			' sorted list containing previously lookup conditions. key=ConditionIndex, value=condition



	''' <summary>
	''' Must run before InsertConditionInfo, DeleteConditionInfo or ConditionIndex, since all three
	''' work from the msCondition and mnConditionIndex set here.
	''' </summary>
	Public Sub SetCondition(ByVal sCondition As String)
		' SPECIAL USE - DO NOT USE DIRECTLY
		' This function is called by the data layer trader class for the most part.  It is used to look
		' up the numeric representation of this condition given a string representation of it.  If the numeric
		' value does not already exist, it will be added to the table with the string representation.

		Dim sExceptionInfo As String = String.Empty

		Try

			' we only need to resolve a new condition index if the condition string is not empty
			If ((Not sCondition Is Nothing) AndAlso (sCondition.Length > 0)) Then
				mnConditionIndex = -1
				msCondition = sCondition
				' now that the string is filled, fill in the index for this filter
				mnConditionIndex = GetConditionIndex()
			Else
				' if the sCondition passed in is nothing, then assume that the condition 
				' is a blank condition so that it matches against everything.  Set the
				' member variables appropriately
				msCondition = ""
				' these values should not get used in this situation.  if they do, then
				' there is a problem in the calling module.
				mnConditionIndex = -1
			End If

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
		End Try
	End Sub


	''' <summary>
	''' Returns "" when there is no database or no row has that index. After a logged error it
	''' returns Nothing, the function default.
	''' </summary>
	Public Function GetCondition(ByVal nConditionIndex As Integer) As String
		' SPECIAL USE - DO NOT USE DIRECTLY
		' This function is called by the data layer trader class for the most part.  It is used to look
		' up the string representation of a condition given its numeric index.

		Dim sExceptionInfo As String = String.Empty

		Try

			' see if we have already looked up this condition
			If mcolConditions.Contains(nConditionIndex) Then

				GetCondition = CStr(mcolConditions.Item(nConditionIndex))

			Else

				If moDBResults Is Nothing Then
					GetCondition = ""
				Else

					Dim sCondition As String
					Dim moConditionInfo As DAO.Recordset
					' Seek works only on a table-type recordset with its Index property set, which
					' is why the table is opened with dbOpenTable and the index is assigned before
					' seeking.
					moConditionInfo = moDBResults.OpenRecordset(CONDITION_INFO_TABLE, DAO.RecordsetTypeEnum.dbOpenTable)
					With moConditionInfo

						Try
							.Index = CONDITION_INFO_TABLE & INDEX_SEEK_INDEX

							.Seek("=", nConditionIndex)
							If (.NoMatch = False) Then
								sCondition = CStr(.Fields("Condition").Value)
							Else
								sCondition = ""
							End If

						Finally
							.Close()
						End Try

					End With
					' A miss is also cached, as "". Later calls for the same index return "" from
					' the cache without reading the table again.
					mcolConditions.Add(nConditionIndex, sCondition)

					GetCondition = sCondition

				End If

			End If


		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
		End Try

	End Function


	''' <summary>
	''' Inserts msCondition through the stored insert query. Returns True only if Execute completes;
	''' a logged error leaves the default False.
	''' </summary>
	Public Function InsertConditionInfo() As Boolean
		' SPECIAL USE - DO NOT USE DIRECTLY

		' performes the SQL insert query
		Dim sExceptionInfo As String = String.Empty

		Try

			Dim oDef As DAO.QueryDef

			' queryDef to insert data into the ConditionInfo table
			oDef = moDBResults.QueryDefs(CONDITION_INFO_TABLE & QUERYDEF_INSERT)
			With oDef
				' insert the filters back into the table
				.Parameters("parCondition").Value = msCondition
				.Execute()
			End With

			InsertConditionInfo = True

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
		End Try
	End Function


	''' <summary>
	''' Deletes by condition text, not by index, using the stored delete query. Returns False when
	''' there is no database or when an error is logged.
	''' </summary>
	Public Function DeleteConditionInfo() As Boolean

		Dim sExceptionInfo As String = String.Empty

		Try

			If moDBResults Is Nothing Then
				DeleteConditionInfo = False
			Else

				Dim oDef As DAO.QueryDef

				' queryDef to delete data from the ConditionInfo table
				oDef = moDBResults.QueryDefs(CONDITION_INFO_TABLE & QUERYDEF_DELETE)
				With oDef
					.Parameters("parCondition").Value = msCondition
					.Execute()
				End With

				If Not mcolConditions Is Nothing Then
					Dim nPos As Integer = mcolConditions.IndexOfValue(msCondition)
					Do While nPos >= 0
						mcolConditions.RemoveAt(nPos)
						nPos = mcolConditions.IndexOfValue(msCondition)
					Loop
				End If

				DeleteConditionInfo = True

			End If


		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
		End Try
	End Function


	''' <summary>
	''' Holds -1 after SetCondition received Nothing or "", or when its lookup did not complete.
	''' </summary>
	ReadOnly Property ConditionIndex() As Integer
		' returns the ConditionIndex of the current condition.

		Get
			Dim sExceptionInfo As String = String.Empty

			Try

				ConditionIndex = mnConditionIndex

			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
			End Try
		End Get
	End Property

	ReadOnly Property TableName() As String
		Get
			Dim sExceptionInfo As String = String.Empty

			Try

				TableName = CONDITION_INFO_TABLE

			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
			End Try

		End Get
	End Property

	''' <summary>
	''' Returns 0, the Integer default, when there is no database or when the row still cannot be
	''' found after the insert. Real indexes therefore cannot be told apart from failure by callers
	''' that expect 0 to be unused.
	''' </summary>
	Private Function GetConditionIndex() As Integer

		' returns the ConditionIndex given a condition string
		' 1. find the condition in the ConditionInfo table
		' 2. if not found, add it
		' 3. return the value of the condition

		Dim nConditionIndex As Integer

		If moDBResults Is Nothing Then
		Else
			Dim moConditionInfo As DAO.Recordset
			moConditionInfo = moDBResults.OpenRecordset(CONDITION_INFO_TABLE, DAO.RecordsetTypeEnum.dbOpenTable)

			With moConditionInfo

				Try
					.Index = CONDITION_INFO_TABLE & INDEX_SEEK_INFO
					.Seek("=", msCondition)
					If (.NoMatch = False) Then

						nConditionIndex = CInt(.Fields("ConditionIndex").Value)

					Else

						' The insert goes through a separate query, so the open recordset is
						' searched again afterwards to read the index the table assigned to the
						' new row.
						InsertConditionInfo()

						' lookup
						.Seek("=", msCondition)
						If (.NoMatch = False) Then
							nConditionIndex = CInt(.Fields("ConditionIndex").Value)
						End If

					End If

				Finally
					.Close()
				End Try

			End With

			GetConditionIndex = nConditionIndex

		End If


	End Function
End Class
''' <summary>
''' Option contract record. Equality and ordering cover Call, ExpirationDate, OldSymbol,
''' StrikePrice, Symbol, UnderlyingSymbol and Unit. IsFromRealChain and Type take no part.
''' </summary>
Public Class COption
	Implements IOption
	Implements IComparable

	Private msSymbol As String
	Private msOldSymbol As String
	Private msUnderlyingSymbol As String
	Private mbCall As Boolean
	Private mfStrikePrice As Single
	Private mdExpirationDate As Date
	Private mnUnit As Integer
	Private mbRealChain As Boolean
	Private mnOptionType As enuOptionType

	Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo

		Dim sExceptionInfo As String = String.Empty

		Try

			' Nothing and objects that do not implement IOption return -1 instead of throwing.
			If oObject Is Nothing Then Return -1
			If (TypeOf oObject Is IOption) = False Then Return -1

			Dim oOption As IOption = DirectCast(oObject, IOption)

			Dim i As Integer

			' Keys are compared in a fixed priority: call/put first, then expiry, old symbol,
			' strike, symbol, underlying and unit. Changing this order changes how sorted option
			' lists come out.
			i = -oOption.Call.CompareTo(mbCall)
			If i <> 0 Then Return i
			i = -oOption.ExpirationDate.CompareTo(mdExpirationDate)
			If i <> 0 Then Return i
			i = -String.Compare(oOption.OldSymbol, msOldSymbol)
			If i <> 0 Then Return i
			i = -oOption.StrikePrice.CompareTo(mfStrikePrice)
			If i <> 0 Then Return i
			i = -oOption.Symbol.CompareTo(msSymbol)
			If i <> 0 Then Return i
			i = -String.Compare(oOption.UnderlyingSymbol, msUnderlyingSymbol)
			If i <> 0 Then Return i
			i = -oOption.Unit.CompareTo(mnUnit)
			Return i

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
		End Try

	End Function

	''' <summary>
	''' Copies the same seven fields that CompareTo uses, so a clone compares as 0 against its
	''' source. IsFromRealChain and Type keep their defaults in the copy.
	''' </summary>
	Private Function Clone() As IOption Implements IOption.Clone

		' this is a clone returning function.  It will create a new option and assign
		' all of its property values to match that of this option.  This is useful
		' to get copies of options that will not change if this option changes.

		Dim oNewOption As New COption

		With oNewOption

			.Call = mbCall
			.ExpirationDate = mdExpirationDate
			.OldSymbol = msOldSymbol
			.StrikePrice = mfStrikePrice
			.Symbol = msSymbol
			.UnderlyingSymbol = msUnderlyingSymbol
			.Unit = mnUnit

		End With

		Return oNewOption

	End Function

	''' <summary>
	''' Sets the same seven fields as Clone. IsFromRealChain and Type on this object are left
	''' unchanged.
	''' </summary>
	Private Sub CopyProperties(ByVal oSource As IOption) Implements IOption.CopyProperties

		mbCall = oSource.Call
		mdExpirationDate = oSource.ExpirationDate
		msOldSymbol = oSource.OldSymbol
		mfStrikePrice = oSource.StrikePrice
		msSymbol = oSource.Symbol
		msUnderlyingSymbol = oSource.UnderlyingSymbol
		mnUnit = oSource.Unit

	End Sub

	''' <summary>
	''' Writes only symbol, call flag, strike, expiry and unit. OldSymbol, UnderlyingSymbol,
	''' IsFromRealChain and Type are not stored, so a round trip leaves them at their defaults in
	''' the reader.
	''' </summary>
	Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter) Implements IOption.ToBinary
		' serialize this object to oBin

		Dim sExceptionInfo As String = String.Empty

		Try

			oBin.Write(msSymbol)
			oBin.Write(mbCall)
			oBin.Write(mfStrikePrice)
			' The expiry is stored as an OLE Automation date: a double counting days, with the
			' time of day as the fraction, so noon adds 0.5.
			oBin.Write(mdExpirationDate.ToOADate())
			oBin.Write(mnUnit)

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
		End Try

	End Sub

	''' <summary>
	''' Reads fields in exactly the order ToBinary writes them. Reordering or adding a field on
	''' either side breaks every existing stream.
	''' </summary>
	Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader) Implements IOption.FromBinary
		' deserialize this class from oBin

		Dim sExceptionInfo As String = String.Empty

		Try

			msSymbol = oBin.ReadString
			mbCall = oBin.ReadBoolean
			mfStrikePrice = oBin.ReadSingle
			mdExpirationDate = Date.FromOADate(oBin.ReadDouble)
			mnUnit = oBin.ReadInt32

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
		End Try

	End Sub

	Public Property Symbol() As String Implements IOption.Symbol
		Get
			Dim sExceptionInfo As String = String.Empty

			Try

				Symbol = msSymbol

			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
			End Try

		End Get
		Set(value As String)
			msSymbol = value
		End Set
	End Property

	Private Property OldSymbol() As String Implements IOption.OldSymbol
		Get
			Return msOldSymbol
		End Get
		Set(value As String)
			msOldSymbol = value
		End Set
	End Property

	Public Property UnderlyingSymbol() As String Implements IOption.UnderlyingSymbol
		Get
			Dim sExceptionInfo As String = String.Empty

			Try

				UnderlyingSymbol = msUnderlyingSymbol

			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
			End Try

		End Get
		Set(value As String)
			msUnderlyingSymbol = value
		End Set
	End Property

	Private Property [Call]() As Boolean Implements IOption.Call
		Get
			Return mbCall
		End Get
		Set(value As Boolean)
			mbCall = value
		End Set
	End Property

	Public Property StrikePrice() As Single Implements IOption.StrikePrice
		Get
			Dim sExceptionInfo As String = String.Empty

			Try

				StrikePrice = mfStrikePrice

			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
			End Try

		End Get
		Set(value As Single)
			mfStrikePrice = value
		End Set
	End Property

	Private Property ExpirationDate() As Date Implements IOption.ExpirationDate
		Get
			Return mdExpirationDate
		End Get
		Set(value As Date)
			mdExpirationDate = value
		End Set
	End Property

	Private Property Unit() As Integer Implements IOption.Unit
		Get
			Return mnUnit
		End Get
		Set(value As Integer)
			mnUnit = value
		End Set
	End Property

		Private Property IsFromRealChain() As Boolean Implements IOption.IsFromRealChain
			Get
				Return mbRealChain
			End Get
			Set(value As Boolean)
				mbRealChain = value
			End Set
		End Property

		Private Property Type() As enuOptionType Implements IOption.Type
			Get
				Return mnOptionType
			End Get
			Set(value As enuOptionType)
				mnOptionType = value
			End Set
		End Property

	' The IsRegular, Weekly, IsIntraWeek, and IsQuarterly properties are just short-cut accessors to the option def Option Type enumeration.
	' They still persist using the option def Option Type enumeration.

	Public ReadOnly Property IsRegular() As Boolean Implements IOption.IsRegular
		Get
			Dim sExceptionInfo As String = String.Empty

			Try

				IsRegular = (mnOptionType = enuOptionType.enuRegular)

			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
			End Try
		End Get
	End Property

	Public ReadOnly Property IsWeekly() As Boolean Implements IOption.IsWeekly
		Get
			Dim sExceptionInfo As String = String.Empty

			Try

				IsWeekly = (mnOptionType = enuOptionType.enuWeekly)

			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
			End Try
		End Get
	End Property

	Public ReadOnly Property IsIntraWeek() As Boolean Implements IOption.IsIntraWeek
		Get
			Dim sExceptionInfo As String = String.Empty

			Try

				IsIntraWeek = (mnOptionType = enuOptionType.enuIntraWeek)

			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
			End Try
		End Get
	End Property

	Public ReadOnly Property IsQuarterly() As Boolean Implements IOption.IsQuarterly
		Get
			Dim sExceptionInfo As String = String.Empty

			Try

				IsQuarterly = (mnOptionType = enuOptionType.enuQuarterly)

			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sExceptionInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, False)
			End Try
		End Get
	End Property
End Class
