' Collection that can be reached both by position and by key, with separate Item and Remove
' overloads for Integer indexes and Object keys, plus key lookup by index.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Collections.Generic

<Guid("AE091AA5-B643-49CC-A8EB-ABC38785160C")> _
Public Interface INSCollection

    ReadOnly Property Count() As Integer

    Sub Add(ByVal oKey As Object, ByVal oValue As Object)

    Sub Clear()

    Function Contains(ByVal oValue As Object) As Boolean

    ''' <summary>
    ''' With an Integer argument, overload resolution picks this index overload rather than
    ''' Item(Object). An Integer key can be reached through the key overload only when it is passed
    ''' as an Object.
    ''' </summary>
    Default Property Item(ByVal nIndex As Integer) As Object

    Default Property Item(ByVal oKey As Object) As Object

    ReadOnly Property Key(ByVal nIndex As Integer) As Object

    Sub Remove(ByVal nIndex As Integer)

    Sub Remove(ByVal oKey As Object)

    ''' <summary>
    ''' Gives the position of a key, which can then be used with the index-based Item, Key and
    ''' Remove.
    ''' </summary>
    Function IndexOfKey(ByVal oKey As Object) As Integer

    ReadOnly Property Values() As System.Collections.ICollection
    ReadOnly Property Keys() As System.Collections.ICollection

End Interface
