' Declares a keyed collection that can be addressed by position or by key.
Imports System.Runtime.InteropServices

<Guid("4D856B1C-2789-43B4-941A-F53BDE88C3C5")> _
Public Interface INSCollection
    ReadOnly Property Count() As Integer
    Sub Add(ByVal oKey As Object, ByVal oValue As Object)
    Sub Clear()
    Function Contains(ByVal oValue As Object) As Boolean
    ''' <summary>
    ''' With both Default overloads present, an Integer argument binds to this index overload; to
    ''' look up an Integer key, pass it as Object, for example coll(CObj(5)).
    ''' </summary>
    Default Property Item(ByVal nIndex As Integer) As Object
    Default Property Item(ByVal oKey As Object) As Object
    ReadOnly Property Key(ByVal nIndex As Integer) As Object
    Sub Remove(ByVal nIndex As Integer)
    Sub Remove(ByVal oKey As Object)
    Function IndexOfKey(ByVal oKey As Object) As Integer
    ReadOnly Property Values() As System.Collections.ICollection
    ReadOnly Property Keys() As System.Collections.ICollection
End Interface
