Imports System.Runtime.InteropServices
Imports System.Collections

''--------------------------------------------------------------------------------------------------
'' COLLECTION INTERFACE
''--------------------------------------------------------------------------------------------------
<Guid("8503C355-C756-407B-98A3-662B07B8110E")> _
Public Interface INSCollection

#Region "Properties & Methods"

	ReadOnly Property Count() As Integer      ' Returns the number of Items in the Collection

	''' <summary>
	''' Add takes the key first and the value second.
	''' </summary>
	Sub Add(ByVal oKey As Object, ByVal oValue As Object) ' Adds an Item to the Collection, we are obliged to use a Key as the NS functions do not know the live shortcut numbers

	Sub Clear()                         ' Removes all Items from the Collection

	''' <summary>
	''' Contains tests values, not keys. Use IndexOfKey to look up a key.
	''' </summary>
	Function Contains(ByVal oValue As Object) As Boolean                 ' Returns True if the given Item is part of the Collection

	''' <summary>
	''' There are two Default overloads. An argument of static type Integer picks this positional
	''' one, so a boxed Integer key must be passed typed as Object to reach the key overload.
	''' </summary>
	Default Property Item(ByVal nIndex As Integer) As Object ' Returns the Item at the Index position

	Default Property Item(ByVal oKey As Object) As Object    ' Indexes the Collection via the Key, returns the Value/Item

	''' <summary>
	''' Key and Item share nIndex, so Key(i) is the key of Item(i).
	''' </summary>
	ReadOnly Property Key(ByVal nIndex As Integer) As Object  ' Returns the Key of a given Item, reading property

	Sub Remove(ByVal nIndex As Integer)                ' Removes the Item at the given Index position

	''' <summary>
	''' Remove is overloaded the same way as Item: Integer removes by position, Object removes by
	''' key.
	''' </summary>
	Sub Remove(ByVal oKey As Object)                   ' Removes the Item with the given Key

	Function IndexOfKey(ByVal oKey As Object) As Integer      ' Passed Key is sought for in the Collection; the Index of the Item is returned

  ''' <summary>
  ''' Values and Keys are returned as plain ICollection, so the caller gets no typed access to the
  ''' items or keys.
  ''' </summary>
  ReadOnly Property Values() As ICollection                    ' column with values
  ReadOnly Property Keys() As ICollection               ' column with keys

	#End Region

End Interface
