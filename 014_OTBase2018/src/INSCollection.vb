Imports System.Runtime.InteropServices

<Guid("585F8381-1EBC-4F6D-91E4-DD86ECF2B1E2")> _
Public Interface INSCollection

    '### Any changes made to this class need to be made also in the VB6 version of
    '### INSCollection class

    ReadOnly Property Count() As Integer
    Sub Add(ByVal oKey As Object, ByVal oValue As Object)
    Sub Clear()
    Function Contains(ByVal oValue As Object) As Boolean
    ''' <summary>
    ''' Item and Remove are overloaded on Integer and Object. An Integer argument always binds to
    ''' the index overload, so pass integer keys typed as Object.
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
