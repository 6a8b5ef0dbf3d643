' A keyed collection of Objects that can also be addressed by position. Item and Remove are
' overloaded on an Integer index versus an Object key, and Key and IndexOfKey convert between the
' two.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("D51AFBC4-35FE-4D0C-837C-3A5A59BC0EC1")>
Public Interface INSCollection

#Region "Properties"

    ReadOnly Property Count() As Integer

    Default Property Item(ByVal nIndex As Integer) As Object
    ''' <summary>
    ''' An argument typed as Integer binds to the nIndex overload at compile time, so an integer key
    ''' has to be passed typed as Object.
    ''' </summary>
    Default Property Item(ByVal oKey As Object) As Object

    ReadOnly Property Key(ByVal nIndex As Integer) As Object

    ReadOnly Property Values() As System.Collections.ICollection

    ReadOnly Property Keys() As System.Collections.ICollection

#End Region

#Region "Methods"

    Sub Add(ByVal oKey As Object, ByVal oValue As Object)

    Sub Clear()

    ''' <summary>
    ''' Contains takes a value, not a key; IndexOfKey works with keys.
    ''' </summary>
    Function Contains(ByVal oValue As Object) As Boolean

    Sub Remove(ByVal nIndex As Integer)

    Sub Remove(ByVal oKey As Object)

    Function IndexOfKey(ByVal oKey As Object) As Integer

#End Region

End Interface
