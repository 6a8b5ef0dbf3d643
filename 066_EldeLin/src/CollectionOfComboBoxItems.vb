' Holds arbitrary objects for combo boxes in a private generic list and lets callers find one by
' its display text. Add, Insert, Remove, Count, Item and GetEnumerator all work on that inner
' list, so the inherited CollectionBase storage receives nothing from them, and Clear empties
' both. Option Compare Text makes the string test in ComboItemFromString case-insensitive, so a
' search for "abc" finds an item whose ToString is "ABC".
Option Compare Text

''' <summary>
''' The CollectionOfComboBoxItems class provides a collection of utility
''' functions to work with  items in ComboBoxes. The purpose of this collection
''' is to be able to have those utilities available to many form objects.
''' </summary>
<Serializable()> Public Class CollectionOfComboBoxItems
    Inherits System.Collections.CollectionBase
    Implements EldeLin.ICollectionOfComboBoxItems

    Private m_System As EldeLin.ISystem
    Private m_Collection As System.Collections.ObjectModel.Collection(Of System.Object)

    Public Sub New(ByVal oSystem As EldeLin.ISystem)

        m_System = oSystem
        m_Collection = New System.Collections.ObjectModel.Collection(Of Object)

    End Sub

    ''' <summary>
    ''' Reads the inner list rather than the base list; an index outside 0 to Count - 1 raises
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Shadows ReadOnly Property Item(ByVal nIndex As Integer) As Object Implements EldeLin.ICollectionOfComboBoxItems.Item
        Get
            Item = m_Collection.Item(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Scans in insertion order and returns the first item whose ToString equals sValue; if nothing
    ''' matches, the function ends without assigning a result and returns Nothing.
    ''' </summary>
    Public Function ComboItemFromString(ByVal sValue As String) As Object Implements EldeLin.ICollectionOfComboBoxItems.ComboItemFromString

        Dim objItem As Object
        Dim sItem As String

        For Each objItem In m_Collection

            sItem = objItem.ToString

            If sItem = sValue Then
                ComboItemFromString = objItem
                Exit Function
            End If

        Next

    End Function

    Public Sub Add(ByVal objItem As Object) Implements EldeLin.ICollectionOfComboBoxItems.Add

        m_Collection.Add(objItem)

    End Sub

    Public Shadows Sub Clear() Implements EldeLin.ICollectionOfComboBoxItems.Clear

        m_Collection.Clear()
        MyBase.Clear()

    End Sub

    Public Shadows Function Count() As Integer Implements EldeLin.ICollectionOfComboBoxItems.Count
        Count = m_Collection.Count
    End Function

    Public Shadows Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Object) Implements EldeLin.ICollectionOfComboBoxItems.GetEnumerator, System.Collections.Generic.IEnumerable(Of Object).GetEnumerator
        GetEnumerator = m_Collection.GetEnumerator
    End Function

    ''' <summary>
    ''' nIndex may equal Count to append at the end, and items at or after nIndex move up by one.
    ''' </summary>
    Public Sub Insert(ByVal nIndex As Integer, ByVal objItem As Object) Implements EldeLin.ICollectionOfComboBoxItems.Insert

        m_Collection.Insert(nIndex, objItem)

    End Sub

    ''' <summary>
    ''' Removes only the first item that Equals objItem; nothing happens if no item matches.
    ''' </summary>
    Public Shadows Sub Remove(ByVal objItem As Object) Implements EldeLin.ICollectionOfComboBoxItems.Remove

        m_Collection.Remove(objItem)

    End Sub

End Class
