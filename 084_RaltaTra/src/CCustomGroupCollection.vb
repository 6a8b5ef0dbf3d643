' Keeps custom groups in a sorted list keyed by each group's Symbol, compared without regard to
' case, so lookups, duplicate checks and removals all go through the symbol. Adding keeps the
' first group stored for a symbol and logs any later one. Each member wraps its base-list call in
' the same filtered handler: when the filter accepts an exception, it is logged with the native
' stack text, and a function returns its type's default value (Nothing, 0 or False).
Option Strict On

Imports System.Runtime.InteropServices
Imports EldeLin.modOTError

<ComClass(CCustomGroupCollection.ClassId, CCustomGroupCollection.InterfaceId, CCustomGroupCollection.EventsId)> _
Public Class CCustomGroupCollection
	Inherits SortedList

	Public Const ClassId As String = "990C25E3-5D8D-45CB-8737-433871605B83"
	Public Const InterfaceId As String = "CB42C7C3-95E6-4565-962A-6198121FD8CF"
	Public Const EventsId As String = "272826E0-36C4-4973-9B21-56950405EC19"

	Public Sub New()
		' The case-insensitive comparer makes "ABC" and "abc" the same key, and it also sets the
		' sort order used by the index functions.
		MyBase.New(New CaseInsensitiveComparer)
	End Sub

	Default Public Property Item(ByVal sGroupSymbol As String) As CCustomGroup
		Get
			Dim lastStackTrace As String = String.Empty
			Try
				' A symbol that is not present gives Nothing here rather than an exception.
				Return CType(MyBase.Item(sGroupSymbol), CCustomGroup)
			Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, lastStackTrace)
				Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
					vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lastStackTrace)
			End Try
		End Get
		Set(ByVal Value As CCustomGroup)
			' Outside the handler: writing to an existing symbol replaces its group, and a new
			' symbol adds an entry.
			MyBase.Item(sGroupSymbol) = Value
		End Set
	End Property

	Public Shadows Sub Add(ByVal oCustomGroup As CCustomGroup)
		Dim lastStackTrace As String = String.Empty
		Try
			' The duplicate test uses the same case-insensitive comparer, so a group whose symbol
			' differs only in case is refused and the stored group stays.
			If MyBase.Contains(oCustomGroup.Symbol) Then
				Dim oExistingGroup As CCustomGroup = Item(oCustomGroup.Symbol)

				Log("Custom Group Symbol {0} ({1}) already in the collection. Group {2} not added.", _
					oExistingGroup.Symbol, oExistingGroup.Name, _
					oCustomGroup.Name)
			Else
				MyBase.Add(oCustomGroup.Symbol, oCustomGroup)
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, lastStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
				vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lastStackTrace)
		End Try
	End Sub

	Public Function IndexOf(ByVal oCustomGroup As CCustomGroup) As Integer
		Dim lastStackTrace As String = String.Empty
		Try
			' Matches by value equality on the group objects and gives -1 when none matches.
			Return MyBase.IndexOfValue(oCustomGroup)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, lastStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
				vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lastStackTrace)
		End Try
	End Function

	Public Function IndexOf(ByVal sGroupSymbol As String) As Integer
		Dim lastStackTrace As String = String.Empty
		Try
			' Gives the group's sorted position, or -1 for a symbol that is absent.
			Return IndexOfKey(sGroupSymbol)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, lastStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
				vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lastStackTrace)
		End Try
	End Function

	Public Shadows Sub Remove(ByVal sGroupSymbol As String)
		Dim lastStackTrace As String = String.Empty
		Try
			' Removing a symbol that is not present leaves the list unchanged.
			MyBase.Remove(sGroupSymbol)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, lastStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
				vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lastStackTrace)
		End Try
	End Sub

	Public Shadows Sub Remove(ByVal oCustomGroup As CCustomGroup)
		Dim lastStackTrace As String = String.Empty
		Try
			' Goes through the symbol, so any group stored under an equal symbol is removed, even
			' if it is a different object.
			Remove(oCustomGroup.Symbol)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, lastStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
				vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lastStackTrace)
		End Try
	End Sub

	Public Shadows Function Contains(ByVal oCustomGroup As CCustomGroup) As Boolean
		Dim lastStackTrace As String = String.Empty
		Try
			' Tests the symbol only, so a different object with the same symbol also counts as
			' contained.
			Return MyBase.Contains(oCustomGroup.Symbol)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, lastStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
				vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lastStackTrace)
		End Try
	End Function

	Public Function ContainsSymbol(ByVal sGroupSymbol As String) As Boolean
		Dim lastStackTrace As String = String.Empty
		Try
			' Handles Nothing before the base call, which rejects a null key, and treats an empty
			' symbol as absent.
			If sGroupSymbol Is Nothing OrElse sGroupSymbol = "" Then
				ContainsSymbol = False
				Exit Function
			End If
			ContainsSymbol = MyBase.Contains(sGroupSymbol)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, lastStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
				vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lastStackTrace)
		End Try
	End Function

	Public Function ContainsName(ByVal sGroupName As String) As Boolean
		Dim lastStackTrace As String = String.Empty
		Try
			Dim oGroup As CCustomGroup
			' Names are not keys, so this scans every group in symbol order and stops at the first
			' name that matches without regard to case.
			For Each oGroup In Values
				If String.Compare(oGroup.Name, sGroupName, True) = 0 Then
					ContainsName = True
					Exit Function
				End If
			Next oGroup

			ContainsName = False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, lastStackTrace)
			Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & _
				vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lastStackTrace)
		End Try
	End Function

End Class
