''' <summary>
''' The interface for the CollectionOfComboBoxItems class.
''' </summary>
Public Interface ICollectionOfComboBoxItems
    Inherits System.Collections.Generic.IEnumerable(Of Object)

    ReadOnly Property Item(ByVal nIndex As Integer) As Object

    ''' <summary>
    ''' Searches the items in the collection look for the one whose string 
    ''' representation() matches sValue.
    ''' </summary>
    ''' <returns>Returns the item; Nothing if the item is not found.</returns>
    Function ComboItemFromString(ByVal sValue As String) As Object
    Sub Add(ByVal objItem As Object)
    Sub Clear()
    Function Count() As Integer
    ''' <summary>
    ''' Shadows the inherited IEnumerable(Of Object).GetEnumerator, which has the same signature.
    ''' The class maps both to one method, so either path walks the same items.
    ''' </summary>
    Shadows Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Object)

    Sub Insert(ByVal nIndex As Integer, ByVal objItem As Object)
    Sub Remove(ByVal objItem As Object)
End Interface
