Imports System.Runtime.InteropServices

<Guid("E0AF943F-3D15-435B-9FC2-41489127A1D4")> _
Public Interface INSCollection
    ' OK, I went all over the place to resolve it, but can't figure out what's the 
    ' problem with the Public collections in CNSCollections.
    ' There's always an error when implementing those collections on a class.
    ' Error 429 ActiveX cannot create object
    ' There are two places where it is used.
    ' 1 . ScreenParameters
    ' 2. Patterns

    ' So to solve it for now, these two classes will have their own individual collections.
    ' This is not acceptable, but can't do much about it. 
    ' (Patterns may be re-written, so this is not going to be a problem there)

    ' -------- public functions ---------------------------------------
    ' Number of items
    ReadOnly Property Count As Integer

    ' Add new object
    Sub Add(ByVal oKey As Object, ByVal oValue As Object)

    ' Empty collection
    Sub Clear()

    ' Find out if contained in collection
    Function Contains(ByVal oValue As Object) As Boolean

    ' Get item
    Default Property Item(ByVal nIndex As Integer) As Object
    ''' <summary>
    ''' Item and Remove are overloaded on an Integer index and an Object key. Passing an Integer
    ''' variable picks the index overload, so an integer key must be typed as Object to be found by
    ''' key.
    ''' </summary>
    Default Property Item(ByVal oKey As Object) As Object
    ReadOnly Property Key(ByVal nIndex As Integer) As Object

    ' Removing
    Sub Remove(ByVal nIndex As Integer)
    Sub Remove(ByVal oKey As Object)

    ' Search string index
    Function IndexOfKey(ByVal oKey As Object) As Integer

    ' Values and keys
    ReadOnly Property Values As ICollection
    ReadOnly Property Keys As ICollection

    ' done
End Interface
