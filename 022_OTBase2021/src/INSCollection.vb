' Keyed collection contract whose entries can be reached either by integer position or by key.
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

' Custom Collection interface for Classic VB functionality
<GuidAttribute("3DFE8541-635D-4AB0-A031-33537940BF20")> _
Public Interface INSCollection
    ReadOnly Property Count() As Integer
    Sub Add(ByVal oKey As Object, ByVal oValue As Object)
    Sub Clear()
    Function Contains(ByVal oValue As Object) As Boolean

    ''' <summary>
    ''' Item and Remove are overloaded on Integer and Object, so an Integer argument selects the
    ''' position overload rather than the key overload.
    ''' </summary>
    Default Property Item(ByVal nIndex As Integer) As Object
    Default Property Item(ByVal oKey As Object) As Object
    ReadOnly Property Key(ByVal nIndex As Integer) As Object
    Sub Remove(ByVal nIndex As Integer)
    Sub Remove(ByVal oKey As Object)
    Function IndexOfKey(ByVal oKey As Object) As Integer
    ReadOnly Property Values() As Collections.ICollection
    ReadOnly Property Keys() As Collections.ICollection

End Interface
