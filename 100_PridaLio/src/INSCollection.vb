' Keyed collection that also allows positional access by integer index, with read/write access by
' key.
Imports System.Runtime.InteropServices

<GuidAttribute("3B7622A0-DE57-4BBC-9F68-67BB8A2E575F")> _
Public Interface INSCollection
    ReadOnly Property Count() As Integer
    Sub Add(ByVal oKey As Object, ByVal oValue As Object)
    Sub Clear()
    Function Contains(ByVal oValue As Object) As Boolean
    ''' <summary>
    ''' Item and Remove are overloaded on Integer and Object, so an Integer argument binds to the
    ''' index overload. An Integer key must be passed typed as Object to reach the keyed one.
    ''' </summary>
    Default Property Item(ByVal nIndex As Integer) As Object
    Default Property Item(ByVal oKey As Object) As Object 'read/write
    ReadOnly Property Key(ByVal nIndex As Integer) As Object
    Sub Remove(ByVal nIndex As Integer)
    Sub Remove(ByVal oKey As Object)
    Function IndexOfKey(ByVal oKey As Object) As Integer
    ReadOnly Property Values() As Collections.ICollection
    ReadOnly Property Keys() As Collections.ICollection
End Interface
