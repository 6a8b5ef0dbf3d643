' Defines a keyed collection addressed both by position and by key, with Item and Remove
' overloaded for each. Because Item is Default, coll(3) and coll(key) pick overloads by argument
' type, so an Integer argument resolves to the positional form.
Option Strict Off
Option Explicit On
<System.Runtime.InteropServices.Guid("BAA2C7C9-AA4C-4C31-9E2C-2F7EA9C14971")> _
Public Interface INSCollection
	ReadOnly Property Count() As Integer
	Sub Add(ByVal oKey As Object, ByVal oValue As Object)
	Sub Clear()
	Function Contains(ByVal oValue As Object) As Boolean
	Default Property Item(ByVal nIndex As Integer) As Object 
	Default Property Item(ByVal oKey As Object) As Object 
	ReadOnly Property Key(ByVal nIndex As Integer) As Object 
	Sub Remove(ByVal nIndex As Integer)
	Sub Remove(ByVal oKey As Object)
	Function IndexOfKey(ByVal oKey As Object) As Integer
	ReadOnly Property Values() As System.Collections.ICollection
	ReadOnly Property Keys() As System.Collections.ICollection
End Interface
