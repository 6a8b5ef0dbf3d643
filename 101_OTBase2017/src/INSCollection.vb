' A collection whose entries can be reached both by integer position and by key.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("B0CA7C7B-76F3-4B2D-BF09-722495F4D8A2")> Public Interface INSCollection
    ReadOnly Property Count() As Integer
    Sub Add(ByVal oKey As Object, ByVal oValue As Object)
    Sub Clear()
    Function Contains(ByVal oValue As Object) As Boolean
    ''' <summary>
    ''' Item and Remove are overloaded on Integer and Object. An Integer argument binds to the
    ''' position overload, so a key that is itself an Integer must be passed typed as Object.
    ''' </summary>
    Default Property Item(ByVal nIndex As Integer) As Object
    Default Property Item(ByVal oKey As Object) As Object
    ReadOnly Property Key(ByVal nIndex As Integer) As Object
    Sub Remove(ByVal nIndex As Integer)
    Sub Remove(ByVal oKey As Object)
    ''' <summary>
    ''' Bridges the two views: the position it returns feeds the index-based members.
    ''' </summary>
    Function IndexOfKey(ByVal oKey As Object) As Integer
    ReadOnly Property Values() As System.Collections.ICollection
    ReadOnly Property Keys() As System.Collections.ICollection
End Interface
