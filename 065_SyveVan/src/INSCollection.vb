' Declares a collection whose entries are reachable both by position and by key, with Key and
' IndexOfKey converting between the two.
Option Explicit On 
Option Strict On

Imports System
Imports System.Runtime.InteropServices
Imports System.Collections

'SOON TO BE DEPRECATED! (KEPT AROUND FOR BACK2BACK 4.1 AND BACK2BACK3D)

<Guid("F90785A8-A92C-461A-B3A0-E4A46A8EC772")> _
Public Interface INSCollection
    ReadOnly Property Count() As Integer
    Sub Add(ByVal oKey As Object, ByVal oValue As Object)
    Sub Clear()
    Function Contains(ByVal oValue As Object) As Boolean
    ''' <summary>
    ''' The two default Item overloads split on parameter type: an Integer argument selects the
    ''' positional one, so an integer key must be passed typed as Object.
    ''' </summary>
    Default Property Item(ByVal nIndex As Integer) As Object
    Default Property Item(ByVal oKey As Object) As Object
    ReadOnly Property Key(ByVal nIndex As Integer) As Object
    Sub Remove(ByVal nIndex As Integer)
    Sub Remove(ByVal oKey As Object)
    Function IndexOfKey(ByVal oKey As Object) As Integer
    ReadOnly Property Values() As ICollection
    ReadOnly Property Keys() As ICollection
End Interface
