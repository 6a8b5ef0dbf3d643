' Keyed collection reachable by position or by key, with Values and Keys returned as ICollection.
Imports System.Runtime.InteropServices
Imports System.Collections

<Guid("EF696161-A67E-4694-B1F0-3709108330B1")> _
Public Interface INSCollection

    ReadOnly Property Count() As Integer
    Sub Add(ByVal oKey As Object, ByVal oValue As Object)
    Sub Clear()
    Function Contains(ByVal oValue As Object) As Boolean
    Default Property Item(ByVal nIndex As Integer) As Object
    ''' <summary>
    ''' Item and Remove overload on Integer versus Object, so an Integer argument resolves to the
    ''' position form; an Integer key must be passed typed as Object to reach the key form.
    ''' </summary>
    Default Property Item(ByVal oKey As Object) As Object
    ReadOnly Property Key(ByVal nIndex As Integer) As Object
    Sub Remove(ByVal nIndex As Integer)
    Sub Remove(ByVal oKey As Object)
    Function IndexOfKey(ByVal oKey As Object) As Integer
    ReadOnly Property Values() As ICollection
    ReadOnly Property Keys() As ICollection

End Interface
