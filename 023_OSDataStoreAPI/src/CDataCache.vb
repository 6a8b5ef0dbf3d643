Option Explicit On
Option Strict On

''' <summary>
''' The results manager's cache of loaded and saved values, keyed by CResult's cache key. It holds at most the
''' number of entries it was made with; past that the oldest entry makes room.
''' </summary>
Friend Class CDataCache

	Private ReadOnly mnMaxItems As Integer
	Private ReadOnly mcolItems As New Dictionary(Of String, Object)
	Private ReadOnly mqKeys As New Queue(Of String)

	Friend Sub New(ByVal nMaxItems As Integer)
		mnMaxItems = nMaxItems
	End Sub

	Friend Sub Reset()
		mcolItems.Clear()
		mqKeys.Clear()
	End Sub

	Friend Function GetItem(ByVal sKey As String, ByRef bValue As Boolean) As Boolean
		Dim oValue As Object = Nothing
		If Not mcolItems.TryGetValue(sKey, oValue) OrElse Not TypeOf oValue Is Boolean Then Return False
		bValue = CBool(oValue)
		Return True
	End Function

	Friend Function GetItem(ByVal sKey As String, ByRef dValue As Date) As Boolean
		Dim oValue As Object = Nothing
		If Not mcolItems.TryGetValue(sKey, oValue) OrElse Not TypeOf oValue Is Date Then Return False
		dValue = CDate(oValue)
		Return True
	End Function

	Friend Function GetItem(ByVal sKey As String, ByRef fValue As Single) As Boolean
		Dim oValue As Object = Nothing
		If Not mcolItems.TryGetValue(sKey, oValue) OrElse Not TypeOf oValue Is Single Then Return False
		fValue = CSng(oValue)
		Return True
	End Function

	Friend Function GetItem(ByVal sKey As String, ByRef afValues() As Single) As Boolean
		Dim oValue As Object = Nothing
		If Not mcolItems.TryGetValue(sKey, oValue) OrElse Not TypeOf oValue Is Single() Then Return False
		afValues = CType(oValue, Single())
		Return True
	End Function

	Friend Function GetItem(ByVal sKey As String, ByRef abyData() As Byte) As Boolean
		Dim oValue As Object = Nothing
		If Not mcolItems.TryGetValue(sKey, oValue) OrElse Not TypeOf oValue Is Byte() Then Return False
		abyData = CType(oValue, Byte())
		Return True
	End Function

	''' <summary>Adds a value that is not cached yet; a key already held keeps its value.</summary>
	Friend Sub AddItem(ByVal sKey As String, ByVal oValue As Object)
		If mcolItems.ContainsKey(sKey) Then Return
		If mcolItems.Count >= mnMaxItems Then
			Do While mqKeys.Count > 0 AndAlso Not mcolItems.Remove(mqKeys.Dequeue())
			Loop
		End If
		mcolItems.Add(sKey, oValue)
		mqKeys.Enqueue(sKey)
	End Sub

	''' <summary>Caches the value just saved, in place of any value held under the key.</summary>
	Friend Sub UpdateItem(ByVal sKey As String, ByVal oValue As Object)
		If mcolItems.ContainsKey(sKey) Then
			mcolItems(sKey) = oValue
		Else
			AddItem(sKey, oValue)
		End If
	End Sub

	Friend Sub RemoveItem(ByVal sKey As String)
		mcolItems.Remove(sKey)
	End Sub

End Class
