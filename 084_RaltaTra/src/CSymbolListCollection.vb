''' <summary>The symbol lists of a folder, a list's sub-lists or its start lists, in order.</summary>
<ComVisible(True), Guid(modGUIDs.COS_SymbolListCollClassId)> _
Public Class CSymbolListCollection
    Inherits List(Of CSymbolList)

    ''' <summary>Adds the list (once) and returns it.</summary>
    Public Function AddList(ByVal oSymbolList As CSymbolList) As CSymbolList
        If Not Contains(oSymbolList) Then Add(oSymbolList)
        Return oSymbolList
    End Function

    Public Overloads Function Remove(ByVal sListID As String) As Boolean
        Dim nIndex As Integer = FindIndex(Function(o) o.ListID = sListID)
        If nIndex < 0 Then Return False
        RemoveAt(nIndex)
        Return True
    End Function
End Class

''' <summary>The folders of the symbol-list tree, in order.</summary>
<ComVisible(True), Guid(modGUIDs.COS_SymbolListFolderCollClassId)> _
Public Class CSymbolListFolderCollection
    Inherits List(Of CSymbolListFolder)

    ''' <summary>Adds the folder (once) and returns it.</summary>
    Public Function AddFolder(ByVal oFolder As CSymbolListFolder) As CSymbolListFolder
        If Not Contains(oFolder) Then Add(oFolder)
        Return oFolder
    End Function
End Class
