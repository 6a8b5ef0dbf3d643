' Declares a collection of Object values addressable by Integer index or by Object key, with Item
' and Remove overloaded for both. An Integer argument binds to the index overloads, so an Integer
' key must be passed typed as Object.
Imports System.Collections
Imports System.Collections.Generic
<System.Runtime.InteropServices.Guid("55C62D4B-6D1A-4DAF-ADA0-511DE9F09604")> _
Public Interface INSCollection
    Readonly Property Count() As Integer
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
