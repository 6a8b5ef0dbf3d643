Option Strict Off
Option Explicit On

Imports System.IO
Imports EldeLin
Imports OSUtility
Imports OSUtility.modDBUtils
Imports DAO

' Loading the folder and list tree from the system lists database, and the My Symbols lists from their folders.
Partial Public Class CSymbolListManager

    ''' <summary>
    ''' Reads the folders (in FolderID order) and their lists (in ListID order) from the Folders and Lists tables into
    ''' colFolders. A list whose ParentListID names another list goes under that list, else under its folder.
    ''' </summary>
    Private Function LoadLists(ByVal colFolders As CSymbolListFolderCollection) As Boolean
        Dim rsFolders As dao.Recordset
        Dim rsLists As dao.Recordset
        Dim colLists As New Dictionary(Of String, CSymbolList)
        Dim aoLoaded As New List(Of CSymbolList)

        rsFolders = DAOSystemLists.OpenRecordset("SELECT * FROM [" & msSQLSymbolFolderTable & "] ORDER BY [FolderID]", RecordsetTypeEnum.dbOpenSnapshot, RecordsetOptionEnum.dbReadOnly)
        Try
            Do While Not rsFolders.EOF
                Dim oFolder As New CSymbolListFolder(CStr(rsFolders.Fields("FolderName").Value))
                oFolder.FolderID = CStr(rsFolders.Fields("FolderID").Value)
                oFolder.IsEditable = CBool(ScreenForNull(rsFolders.Fields("IsEditable").Value, False))
                oFolder.IsViewable = CBool(ScreenForNull(rsFolders.Fields("IsViewable").Value, True))
                oFolder.IsDeletable = CBool(ScreenForNull(rsFolders.Fields("IsDeletable").Value, False))
                colFolders.AddFolder(oFolder)
                rsFolders.MoveNext()
            Loop
        Finally
            rsFolders.Close()
        End Try

        rsLists = DAOSystemLists.OpenRecordset("SELECT * FROM [" & msSQLSymbolListTable & "] ORDER BY [ListID]", RecordsetTypeEnum.dbOpenSnapshot, RecordsetOptionEnum.dbReadOnly)
        Try
            Dim bIgnoreNewFields As Boolean = Not DBSystemLists.FieldExists(msSQLSymbolListTable, "LastCalculated2")
            Do While Not rsLists.EOF
                Dim oList As New CSymbolList(CStr(rsLists.Fields("ListName").Value), CStr(rsLists.Fields("FolderID").Value))
                oList.SetDefaultProperties(CType(IIf(CInt(rsLists.Fields("ListID").Value) < 0, ILanraFenList.enuListType.enuCustomList, ILanraFenList.enuListType.enuSystemList), ILanraFenList.enuListType))
                SetListData(oList, rsLists, bIgnoreNewFields)
                colLists(oList.ListID) = oList
                aoLoaded.Add(oList)
                rsLists.MoveNext()
            Loop
        Finally
            rsLists.Close()
        End Try

        For Each oList As CSymbolList In aoLoaded
            Dim oParent As CSymbolList = Nothing
            If oList.ParentListID <> oList.ListID AndAlso colLists.TryGetValue(oList.ParentListID, oParent) Then
                oParent.Lists.AddList(oList)
            Else
                Dim oFolder As CSymbolListFolder = FindFolderByID(colFolders, oList.FolderID)
                If oFolder IsNot Nothing Then oFolder.Lists.AddList(oList)
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Adds to the My Symbols folder a list for each saved My Symbols list (a folder under the user's My Symbols
    ''' folder, named after the list), with its symbol count. True when any was added.
    ''' </summary>
    Private Function LoadMySymbolsLists(ByVal oFolder As CSymbolListFolder) As Boolean
        Dim bAdded As Boolean
        Dim sPath As String = UserAppPath & "\My Symbols"
        If oFolder Is Nothing OrElse Not Directory.Exists(sPath) Then Return False
        Dim asDirectories() As String = Directory.GetDirectories(sPath)
        Array.Sort(asDirectories, StringComparer.OrdinalIgnoreCase)
        For Each sDirectory As String In asDirectories
            Dim sListName As String = CFileDatabase.MakeReadableFileName(Path.GetFileName(sDirectory))
            If String.Compare(sListName, MYSYMBOLS_LIST_NAME, True) = 0 Then Continue For
            Dim oList As CSymbolList = AddMySymbolsList(sListName)
            If oList Is Nothing Then Continue For
            Dim oGroups As New CCustomGroupManager
            oGroups.Initialize(sDirectory)
            oGroups.Load()
            oList.Count = oGroups.SymbolsCount()
            bAdded = True
        Next
        Return bAdded
    End Function

End Class
