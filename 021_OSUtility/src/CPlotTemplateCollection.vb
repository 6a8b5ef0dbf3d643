' Wraps a SortedList behind the EldeLin.INSCollection interface, so entries are kept ordered by
' key and can be reached either by key or by their position in that order. Every member delegates
' to the single moCollection field, which Initialize creates. Each getter and method guards its
' call with an exception filter. When EldeLin.modOTError.FilterNativeException accepts the
' exception, it is logged and swallowed and the member returns its type's default. Otherwise the
' exception propagates to the caller. The two Item setters have no such guard.
Option Strict Off
Option Explicit On

Public Class CPlotTemplateCollection
	'local variable to hold collection
	Implements EldeLin.INSCollection

	''' <summary>
	''' Keyed store shared by all members; positions follow key order, so adding "b" then "a" puts
	''' "a" at index 0 and "b" at index 1, and any Add or Remove can shift the index of the entries
	''' after it.
	''' </summary>
	Private moCollection As SortedList

	Private Sub Initialize()
		moCollection = New SortedList()
	End Sub

	Public Sub Add(ByVal oKey As Object, ByVal oValue As Object) Implements EldeLin.INSCollection.Add

		Dim sMatch As String = String.Empty

		Try
			' SortedList.Add throws for a key that is already present or is Nothing instead of
			' replacing it; the keyed Item setter is the way to overwrite.
			moCollection.Add(oKey, oValue)

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMatch)
			' The log text joins the managed stack trace with whatever native detail the filter
			' left in sMatch.
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMatch, False)

		End Try

	End Sub


	Public Sub Clear() Implements EldeLin.INSCollection.Clear
		Dim sMatch As String = String.Empty

		Try
			moCollection.Clear()

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMatch)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMatch, False)

		End Try

	End Sub

	Public Function Contains(ByVal oValue As Object) As Boolean Implements EldeLin.INSCollection.Contains
		Dim sMatch As String = String.Empty

		Try
			' Despite the parameter name, SortedList.Contains tests keys, not stored values; a
			' swallowed exception leaves the result False.
			Contains = moCollection.Contains(oValue)

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMatch)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMatch, False)

		End Try

	End Function

	Public ReadOnly Property Count() As Integer Implements EldeLin.INSCollection.Count
		Get
			Dim sMatch As String = String.Empty

			Try
				' A swallowed exception leaves the result 0.
				Count = moCollection.Count

			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMatch)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMatch, False)

			End Try

		End Get
	End Property


	Public Function IndexOfKey(ByVal oKey As Object) As Integer Implements EldeLin.INSCollection.IndexOfKey
		Dim sMatch As String = String.Empty

		Try
			' Gives the zero-based position of oKey in key order, or -1 when the key is absent; a
			' swallowed exception falls through to the Function's default of 0.
			Return moCollection.IndexOfKey(oKey)

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMatch)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMatch, False)

		End Try

	End Function

	Public Property Item(ByVal nIndex As Integer) As Object Implements EldeLin.INSCollection.Item
		Get
			Dim sMatch As String = String.Empty

			Try
				' nIndex must lie in 0 to Count - 1 or GetByIndex throws; a swallowed exception
				' leaves the result Nothing.
				Item = moCollection.GetByIndex(nIndex)

			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMatch)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMatch, False)

			End Try

		End Get
		Set(ByVal oValue As Object)
			' Replaces the value at an existing position and keeps its key; being unguarded, a bad
			' index throws straight to the caller.
			moCollection.SetByIndex(nIndex, oValue)
		End Set
	End Property

	Public Property Item(ByVal oKey As Object) As Object Implements EldeLin.INSCollection.Item
		Get
			Dim sMatch As String = String.Empty

			Try
				' A key that is not present yields Nothing rather than an exception.
				Item = moCollection(oKey)

			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMatch)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMatch, False)

			End Try

		End Get
		Set(ByVal oValue As Object)
			' Adds the key when absent or overwrites its value when present, so a duplicate key
			' does not throw here as it does in Add.
			moCollection(oKey) = oValue
		End Set
	End Property

	Public ReadOnly Property Key(ByVal nIndex As Integer) As Object Implements EldeLin.INSCollection.Key
		Get
			Dim sMatch As String = String.Empty

			Try
				' Uses the same positions as Item(nIndex), so one index gives a matching key and
				' value.
				Key = moCollection.GetKey(nIndex)

			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMatch)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMatch, False)

			End Try

		End Get
	End Property


	Public ReadOnly Property Keys() As ICollection Implements EldeLin.INSCollection.Keys
		Get
			Dim sMatch As String = String.Empty

			Try
				' The returned collection is a read-only view in sorted key order and reflects
				' later changes to the list.
				Keys = moCollection.Keys

			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMatch)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMatch, False)

			End Try

		End Get
	End Property

	Public Overloads Sub Remove(ByVal nIndex As Integer) Implements EldeLin.INSCollection.Remove
		Dim sMatch As String = String.Empty

		Try
			' Entries after nIndex each move down one position.
			moCollection.RemoveAt(nIndex)

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMatch)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMatch, False)

		End Try

	End Sub

	Public Overloads Sub Remove(ByVal oKey As Object) Implements EldeLin.INSCollection.Remove
		Dim sMatch As String = String.Empty

		Try
			' Removing a key that is not present does nothing.
			moCollection.Remove(oKey)

		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMatch)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMatch, False)

		End Try

	End Sub


	Public ReadOnly Property Values() As ICollection Implements EldeLin.INSCollection.Values
		Get
			Dim sMatch As String = String.Empty

			Try
				' Values come in key order, matching Keys position for position.
				Values = moCollection.Values

			Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sMatch)
				EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMatch, False)

			End Try

		End Get
	End Property
End Class
