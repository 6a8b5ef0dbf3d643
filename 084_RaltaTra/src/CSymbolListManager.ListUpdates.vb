' Keeps the in-memory tree of symbol-list folders and lists in step with their database rows, and
' sets analyzed flags from the profile recordset mrsProfileLists. Most methods build a SQL
' statement with String.Format and run it through UpdateDBWithListInfo or DAOSystemLists.Execute.
' They then update the shared Folders collection or a folder's Lists. Every public member wraps
' its body in a Try whose exception filter first collects a native stack string through
' modOTError.FilterNativeException. When that filter accepts the exception, it is logged with that
' stack, and a function then ends returning its type's default, Nothing or False. The private
' helpers AddFolder and AddSymbolsToClonedList have no Try of their own, so their exceptions go to
' whichever public caller is running.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports EldeLin.modAppStart
Imports OSUtility.modDBUtils
Imports dao

Partial Public Class CSymbolListManager

#Region " Public Interface "

#Region " Constants "

#End Region 'Constants

#End Region 'Public Interface

#Region " List Properies/Methods Open "

#Region " Member Fields "

    ' The name of the SQL table that contains the symbol lists.

#End Region 'Instance fields



    ''' <summary>
    ''' Only the in-memory SQLText of the list whose ID is "1" is assigned here, taking the text
    ''' GetScanListsAnalyzedSQL produces; the list is found by searching the whole Folders tree.
    ''' </summary>
    Public Sub UpdateAllAnalyzedList()
        Dim sNativeExceptionStack As String = String.Empty
        Try
            FindListByID(Folders, "1").SQLText = GetScanListsAnalyzedSQL()
        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' Works in two passes, and the order matters. First IsAnalyzed is cleared on every list except
    ''' list "1" and lists marked IsAlwaysAnalyzed. Then it is set True again only for lists whose
    ''' profile row has IsAnalyzed set. A list that was analyzed but has no such row therefore ends
    ''' up False.
    ''' </summary>
    Public Sub SetListsAnalyzedFlag()
        Dim sNativeExceptionStack As String = String.Empty
        Try
            Dim Lists As CSymbolListCollection = GetLists(True, "")
            For Each oList As CSymbolList In Lists
                ' List "1" is neither cleared here nor set by the recordset pass below, so its
                ' flag is left exactly as it was.
                If oList.ListID = "1" Then Continue For
                If Not oList.IsAlwaysAnalyzed Then
                    oList.IsAnalyzed = False
                End If
            Next oList
            ' A DAO recordset with BOF and EOF both true has no rows, and MoveFirst would fail on
            ' it. Returning here happens after the clearing pass, so every list that is not exempt
            ' is left not analyzed.
            If mrsProfileLists.BOF And mrsProfileLists.EOF Then Return
            ' Rewinds the shared recordset, since earlier code may have left its cursor anywhere.
            mrsProfileLists.MoveFirst()
            While Not mrsProfileLists.EOF
                ' Add analyzed lists
                If CBool(mrsProfileLists.Fields.Item("IsAnalyzed").Value) Then
                    Dim oAnalyzedList As CSymbolList = FindListByID(Folders, CStr(mrsProfileLists.Fields.Item("ListId").Value))
                    ' A ListId in the profile that matches no list in Folders is skipped without
                    ' error.
                    If oAnalyzedList IsNot Nothing Then
                        oAnalyzedList.IsAnalyzed = True
                    End If
                End If
                mrsProfileLists.MoveNext()
            End While

        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' Returns early when the date is unchanged, which avoids a database write. Otherwise the
    ''' object is updated and then the LastCalculated2 column is set for that ListId.
    ''' </summary>
    Public Sub SetListLastCalculated(ByVal oList As CSymbolList, ByVal dLastCalculated As Date)
        Dim sNativeExceptionStack As String = String.Empty
        Try
            If oList.LastCalculated = dLastCalculated Then Return
            oList.LastCalculated = dLastCalculated
            ' The date is written as a quoted string in US format, and ListID is inserted
            ' unquoted, so it must be numeric text.
            Dim sSQL As String = String.Format("UPDATE [Lists] SET [LastCalculated2]='{0}' WHERE [ListId]={1}", DateFormatToUS(dLastCalculated), oList.ListID)
            DAOSystemLists.Execute(sSQL)
        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Sub

#Region " List updates "


    ''' <summary>
    ''' Creates a folder with a fresh name from FindNewFolderName with an empty base and a new ID
    ''' from GetNewID(False, enuCustomList). It is editable, deletable and viewable. The private
    ''' overload does the actual work.
    ''' </summary>
    Public Function AddFolder(ByVal colFolders As CSymbolListFolderCollection) As CSymbolListFolder
        Dim sNativeExceptionStack As String = String.Empty
        Try
            Return AddFolder(colFolders, FindNewFolderName(colFolders, ""), Convert.ToString(GetNewID(False, ILanraFenList.enuListType.enuCustomList)), True, True, True)
        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Function

    ''' <summary>
    ''' If colFolders is Nothing, Folders is used. The row is inserted into the database first, and
    ''' the folder joins the collection only when that insert succeeds; otherwise Nothing is
    ''' returned and the collection is unchanged.
    ''' </summary>
    Private Function AddFolder(ByVal colFolders As CSymbolListFolderCollection, ByVal sFolderName As String, ByVal sFolderID As String, ByVal bIsEditable As Boolean _
                            , ByVal bIsDeletable As Boolean, ByVal bIsViewable As Boolean) As CSymbolListFolder

        If colFolders Is Nothing Then
            colFolders = Folders
        End If
        Dim oFolder As New CSymbolListFolder(sFolderName)
        oFolder.FolderID = sFolderID
        oFolder.IsEditable = bIsEditable
        oFolder.IsDeletable = bIsDeletable
        oFolder.IsViewable = bIsViewable
        If Not AddFolderToDB(oFolder) Then
            Return Nothing
        End If
        ' The object returned by the collection's AddFolder is what the caller receives, so the
        ' local variable is reassigned to it.
        oFolder = colFolders.AddFolder(oFolder)
        Return oFolder
    End Function

    ''' <summary>
    ''' Placeholder {2} appears twice, so FolderName is also stored as Description. The three
    ''' Boolean flags go into the text in their String.Format form, not through CInt. The row is
    ''' written through UpdateDBWithListInfo as a custom-list change.
    ''' </summary>
    Public Function AddFolderToDB(ByVal oFolder As CSymbolListFolder) As Boolean
        Dim sNativeExceptionStack As String = String.Empty
        Try
            Dim sSQL As String = String.Format("INSERT INTO {0} ([FolderID],[FolderName],[IsEditable],[IsViewable],[IsDeletable],[Description]) VALUES ({1},'{2}',{3},{4},{5},'{2}')" _
                        , msSQLSymbolFolderTable, oFolder.FolderID, SQLFixup(oFolder.FolderName), oFolder.IsEditable, oFolder.IsViewable, oFolder.IsDeletable)
            If Not UpdateDBWithListInfo(sSQL, ILanraFenList.enuListType.enuCustomList) Then
                Return False
            End If
            Return True
        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Inserts one list row. ListID fills both ListID and ParentListID, the name is also the
    ''' Description, and FolderLookupID and TotalCount are 0. The flags pass through CInt, so True
    ''' becomes -1 and False 0, while IsQueryBased is formatted as is. LastEdited uses Access #date#
    ''' delimiters.
    ''' </summary>
    Public Function AddNewSymbolListToDB(ByVal oSymbolList As CSymbolList) As Boolean
        Dim sNativeExceptionStack As String = String.Empty
        Try
            Dim sSQL As String = ""
            ' A list that is not query-based stores "0=1" as its SQLText, a condition that matches
            ' no row. A query-based list stores its escaped SQLTextBasic.
            sSQL = String.Format("INSERT INTO [{0}] ([ListID],[FolderID],[FolderLookupID],[ParentListID],[ListName],[Description],[IsEditable],[IsViewable],[IsDeletable],[IsAnalyzed],[IsAlwaysAnalyzed],[IsQueryBased],[BasedOn],[TotalCount],[Periodicity],[Compression],[LastEdited],[SQLText]) VALUES ({1},{2},0,{1},'{3}','{3}',{4},{5},{6},{7},{8},{9},'{10}',0,{11},{12},#{13}#,'{14}')" _
                        , msSQLSymbolListTable, oSymbolList.ListID, oSymbolList.FolderID, SQLFixup(oSymbolList.ListName), CInt(oSymbolList.IsEditable), CInt(oSymbolList.IsViewable) _
                        , CInt(oSymbolList.IsDeletable), CInt(oSymbolList.IsAnalyzed), CInt(oSymbolList.IsAlwaysAnalyzed), oSymbolList.IsQueryBased, oSymbolList.BasedOn _
                        , CInt(oSymbolList.Periodicity), oSymbolList.Compression, DateFormatToUS(Now), If(oSymbolList.IsQueryBased, SQLFixup(oSymbolList.SQLTextBasic), "0=1"))
            If Not UpdateDBWithListInfo(sSQL, oSymbolList.ListType) Then Return False

            ' The profile's analyzed flag is written only for a client session (gbServerScans off)
            ' with no user database set, that is, when msUserDatabase has length 0.
            If Not gbServerScans AndAlso msUserDatabase.Length = 0 Then
                'Addded to preserve functionality if for some odd reason a user is accessing profile lists from databases controlled by data profiles.
                If Not SetProfileListAnalyzed(oSymbolList.ListID, oSymbolList.IsAnalyzed) Then
                    Return False
                End If
            End If
            Return True
        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when no folder is given. The name is the type's default made unique by
    ''' FindNewListName. A custom group keeps the caller's sListId and gets no database row. Every
    ''' other type gets a new ID and is added to the folder only after its insert succeeds.
    ''' </summary>
    Public Function AddSymbolList(ByVal oFolder As CSymbolListFolder, ByVal nListType As ILanraFenList.enuListType, ByVal sListId As String) As CSymbolList
        Dim sNativeExceptionStack As String = String.Empty
        Try
            Dim sListName As String
            sListName = GetDefaultListName(nListType)
            If oFolder Is Nothing Then Return Nothing

            Dim oSymbolList As New CSymbolList(FindNewListName(sListName, False), oFolder.FolderID)
            If nListType = ILanraFenList.enuListType.enuCustomGroup Then
                oSymbolList.ListID = sListId
            Else
                oSymbolList.ListID = Convert.ToString(GetNewID(True, nListType))
            End If

            ' Defaults are applied before the insert, so the database row carries the flags,
            ' periodicity and compression that SetDefaultProperties set.
            oSymbolList.SetDefaultProperties(nListType)
            If nListType <> ILanraFenList.enuListType.enuCustomGroup Then
                If Not AddNewSymbolListToDB(oSymbolList) Then Return Nothing
            End If
            oFolder.Lists.AddList(oSymbolList)
            Return oSymbolList
        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Function
    ''' <summary>
    ''' Maps a list type to its starting name, which callers then make unique. Any type not listed
    ''' gets an empty string.
    ''' </summary>
    Private Function GetDefaultListName(ByVal nListType As ILanraFenList.enuListType) As String
        Select Case nListType
            Case ILanraFenList.enuListType.enuCustomList _
                , ILanraFenList.enuListType.enuCustomList
                Return "New List"
            Case ILanraFenList.enuListType.enuStaticSymbolList
                Return MYSYMBOLS_LIST_NAME
            Case ILanraFenList.enuListType.enuCustomGroup
                Return "My Group"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Returns Nothing in server-scan mode. The folder is looked up by ID "0". If none exists, any
    ''' folder already holding the reserved name is first renamed to a free name, and
    ''' CreateMySymbolsFolderAndList then builds the real one. colFolders is used only for the
    ''' lookup and the rename.
    ''' </summary>
    Public Function GetMySymbolsFolder(ByVal colFolders As CSymbolListFolderCollection) As CSymbolListFolder
        Dim sNativeExceptionStack As String = String.Empty
        Try
            If gbServerScans Then
                Return Nothing
            End If
            If colFolders Is Nothing Then
                colFolders = Folders
            End If
            Dim oSymbolListFolder As CSymbolListFolder
            oSymbolListFolder = FindFolderByID(colFolders, "0")
            If oSymbolListFolder Is Nothing Then
                oSymbolListFolder = FindFolderByName(colFolders, MYSYMBOLS_FOLDER_NAME)
                If oSymbolListFolder IsNot Nothing Then
                    RenameFolder(oSymbolListFolder, FindNewFolderName(colFolders, MYSYMBOLS_FOLDER_NAME))
                End If
                oSymbolListFolder = CreateMySymbolsFolderAndList()
            End If
            Return oSymbolListFolder

        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
        ' Reached only after the catch has logged an exception.
        Return Nothing
    End Function

    ''' <summary>
    ''' Follows the same pattern as GetMySymbolsFolder, with MYGROUPS_FOLDER_ID and
    ''' MYGROUPS_FOLDER_NAME, but it does not check server-scan mode. A folder with the reserved
    ''' name but the wrong ID is renamed before CreateMyCustomGroupsFolder runs.
    ''' </summary>
    Public Function GetMyGroupsFolder(ByVal colFolders As CSymbolListFolderCollection) As CSymbolListFolder
        Dim sNativeExceptionStack As String = String.Empty
        Try
            If colFolders Is Nothing Then
                colFolders = Folders
            End If
            Dim oFolder As CSymbolListFolder
            oFolder = FindFolderByID(colFolders, MYGROUPS_FOLDER_ID)
            If oFolder Is Nothing Then
                oFolder = FindFolderByName(colFolders, MYGROUPS_FOLDER_NAME)
                If oFolder IsNot Nothing Then
                    RenameFolder(oFolder, FindNewFolderName(colFolders, MYGROUPS_FOLDER_NAME))
                End If
                oFolder = CreateMyCustomGroupsFolder()
            End If
            Return oFolder

        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Uses the same look-up-by-ID, rename-clashing-name and create steps, with the OMNIVEST
    ''' constants and CreateOmniVestFolder.
    ''' </summary>
    Public Function GetOmniVestFolder(ByVal colFolders As CSymbolListFolderCollection) As CSymbolListFolder
        Dim sNativeExceptionStack As String = String.Empty

        Try
            If colFolders Is Nothing Then
                colFolders = Folders
            End If
            Dim oSymbolListFolder As CSymbolListFolder
            oSymbolListFolder = FindFolderByID(colFolders, OMNIVEST_FOLDER_ID)
            If oSymbolListFolder Is Nothing Then
                oSymbolListFolder = FindFolderByName(colFolders, OMNIVEST_FOLDER_NAME)
                If oSymbolListFolder IsNot Nothing Then
                    RenameFolder(oSymbolListFolder, FindNewFolderName(colFolders, OMNIVEST_FOLDER_NAME))
                End If
                oSymbolListFolder = CreateOmniVestFolder()
            End If
            Return oSymbolListFolder

        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Removes every list except list "0" from the My Symbols folder's in-memory Lists. No SQL is
    ''' issued here. It returns quietly when GetMySymbolsFolder gives Nothing, as it does in
    ''' server-scan mode.
    ''' </summary>
    Public Sub ClearMySymbolsFolder()
        Dim sNativeExceptionStack As String = String.Empty
        Try
            Dim oMySymbolsFolder As CSymbolListFolder = GetMySymbolsFolder(Folders)
            If oMySymbolsFolder Is Nothing Then Return
            Dim oSymbolList As CSymbolList
            Dim collToDelete As New ArrayList
            For Each oSymbolList In oMySymbolsFolder.Lists
                ' String.Compare returns 0 only for an equal ID, so only list "0" stays in the
                ' folder.
                If String.Compare(oSymbolList.ListID, "0") <> 0 Then
                    collToDelete.Add(oSymbolList)
                End If
            Next oSymbolList
            ' Removal happens in a second loop over the ArrayList copy, so the folder's collection
            ' is not changed while the first loop is enumerating it.
            For Each oSymbolList In collToDelete
                oMySymbolsFolder.Lists.Remove(oSymbolList)
            Next
        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' Like AddNewSymbolListToDB, but it also stores Script, always writes IsAlwaysAnalyzed as 0,
    ''' and formats the four flags without CInt. It always writes the profile analyzed flag, because
    ''' bAddListProfile is never set False.
    ''' </summary>
    Public Function AddListToDB(ByVal oSymbolList As CSymbolList) As Boolean
        Dim sNativeExceptionStack As String = String.Empty
        Try
            Dim sSQL As String = ""
            Dim bAddListProfile As Boolean
            bAddListProfile = True
            With oSymbolList
                ' The placeholders are not in order: {10} to {13} are the IsEditable, IsViewable,
                ' IsDeletable and IsAnalyzed flags, and {14} is the escaped Script.
                sSQL = String.Format("INSERT INTO [{0}] ([ListID],[FolderID],[FolderLookupID],[ParentListID],[ListName],[Description],[IsEditable],[IsViewable],[IsDeletable],[IsAnalyzed],[IsAlwaysAnalyzed],[IsQueryBased],[BasedOn],[TotalCount],[Periodicity],[Compression],[LastEdited],[SQLText],[Script]) VALUES ({1},{2},0,{1},'{3}','{3}',{10},{11},{12},{13},0,{4},'{5}',0,{6},{7},#{8}#,'{9}','{14}')" _
                             , msSQLSymbolListTable, .ListID, .FolderID, SQLFixup(.ListName), .IsQueryBased, .BasedOn, CInt(.Periodicity), .Compression, DateFormatToUS(Now), If(.IsQueryBased, SQLFixup(.SQLTextBasic), "0=1"), .IsEditable, .IsViewable, .IsDeletable, .IsAnalyzed, SQLFixup(.Script))
            End With
            If Not UpdateDBWithListInfo(sSQL, oSymbolList.ListType) Then Return False

            If bAddListProfile AndAlso Not SetProfileListAnalyzed(oSymbolList.ListID, oSymbolList.IsAnalyzed) Then Return False

            Return True

        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Function


    ''' <summary>
    ''' Builds a copy under a unique name from FindNewListName(name, True) with a new ID. The copy
    ''' is always editable, deletable, viewable and analyzed, never always-analyzed, and its
    ''' ParentListID is its own ID. It is placed in oFolder, its row is inserted, its symbol rows
    ''' are copied, and it is marked analyzed in the profile.
    ''' </summary>
    Public Function CloneList(ByVal oSymbolList As CSymbolList, ByVal nNewListType As ILanraFenList.enuListType, ByVal oFolder As CSymbolListFolder) As CSymbolList
        Dim sNativeExceptionStack As String = String.Empty
        Try
            Dim oNewList As New CSymbolList(FindNewListName(oSymbolList.ListName, True))
            Dim sSQL As String

            With oNewList
                .IsAnalyzed = True
                .IsAlwaysAnalyzed = False
                .IsEditable = True
                .IsDeletable = True
                .IsViewable = True
                .IsQueryBased = oSymbolList.IsQueryBased
                .BasedOn = oSymbolList.BasedOn
                .ListType = nNewListType
                .Count = oSymbolList.Count
                .Description = oSymbolList.Description
                .FolderID = oFolder.FolderID
                .Script = oSymbolList.Script
                .UpdateInterval = oSymbolList.UpdateInterval
                .UpdatePeriodically = oSymbolList.UpdatePeriodically
                .ListID = Convert.ToString(GetNewID(True, nNewListType))
                ' Points the clone at its own symbol rows; for example, new ID 57 gives
                ' "([Symbols].[Symbol] IN (SELECT [Symbol] FROM [ScanSymbols] WHERE
                ' [ScanId]=57))".
                .SQLText = "([Symbols].[Symbol] IN (SELECT [Symbol] FROM [ScanSymbols] WHERE [ScanId]=" & oNewList.ListID & "))"
                .ParentListID = .ListID
                ' The copied script is loaded into the new list before UpdatePeriodically is
                ' turned off and the script is regenerated. The stored script therefore carries
                ' the clone's own settings with periodic updating off.
                LoadOmniScript(.Script, oNewList, False)
                .UpdatePeriodically = False
                .Script = CreateOmniScript(oNewList, True)
                oFolder.Lists.AddList(oNewList)
                ' The four flags are literal -1, matching the True values set above, and
                ' TotalCount takes the copied Count.
                sSQL = String.Format("INSERT INTO {0} ([ListID],[FolderID],[FolderLookupID],[ParentListID],[ListName],[Description],[IsEditable],[IsViewable],[IsDeletable],[IsAnalyzed],[IsAlwaysAnalyzed],[IsQueryBased],[BasedOn],[TotalCount],[Periodicity],[Compression],[LastEdited],[SQLText],[Script]) VALUES ({1},{2},0,{1},'{3}','{3}',-1,-1,-1,-1,0,{4},'{5}',{6},{7},{8},#{9}#,'{10}','{11}')" _
             , msSQLSymbolListTable, .ListID, .FolderID, SQLFixup(.ListName), .IsQueryBased, .BasedOn, .Count, CInt(.Periodicity), .Compression, DateFormatToUS(Now), If(.IsQueryBased, SQLFixup(.SQLTextBasic), "0=1"), SQLFixup(.Script))
            End With
            ' Symbols are copied and the profile is updated only when the row insert succeeds;
            ' otherwise Nothing is returned.
            If UpdateDBWithListInfo(sSQL, oSymbolList.ListType) Then
                AddSymbolsToClonedList(oSymbolList, oNewList)
                SetProfileListAnalyzed(oNewList.ListID, True)
                Return oNewList
            Else
                Return Nothing
            End If

        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Function

    ''' <summary>
    ''' An OmniScan clone is passed through ResetList first. Then the original's ScanSymbols rows
    ''' and ScanSortValues symbols are duplicated under the clone's ID with INSERT ... SELECT. For
    ''' example, original 12 and clone 57 copy every row whose ScanId is 12 into new rows with
    ''' ScanId 57.
    ''' </summary>
    Private Sub AddSymbolsToClonedList(ByVal oOrigList As CSymbolList, ByVal oClonedList As CSymbolList)
        If oClonedList.IsOmniScan Then
            ResetList(oClonedList)
        End If
        Dim sSQL As String
        sSQL = String.Format("INSERT INTO [ScanSymbols] SELECT {0} AS [ScanId], [ScanSymbols].[Symbol], [ScanSymbols].[Country], [ScanSymbols].[SymbolType] FROM [ScanSymbols] WHERE [ScanId]={1}", oClonedList.ListID, oOrigList.ListID)
        DAOSystemLists.Execute(sSQL)
        sSQL = String.Format("INSERT INTO [ScanSortValues] SELECT {0} AS [ListId], [ScanSortValues].[Symbol] FROM [ScanSortValues] WHERE [ListId]={1}", oClonedList.ListID, oOrigList.ListID)
        DAOSystemLists.Execute(sSQL)
    End Sub

    ''' <summary>
    ''' Returns False when either the current or the target folder is missing from Folders. The
    ''' in-memory move comes before the database update. The Contains checks keep a repeated call
    ''' from removing a missing list or adding it twice. FolderID on the list changes only after the
    ''' UPDATE succeeds.
    ''' </summary>
    Public Function MoveList(ByVal oSymbolList As CSymbolList, ByVal sNewFolderID As String) As Boolean
        Dim sNativeExceptionStack As String = String.Empty
        Try
            Dim sSQL As String
            ' The new folder ID goes through SQLFixup but is left unquoted, so it must be numeric
            ' text, like ListID.
            sSQL = String.Format("UPDATE [{0}] SET [FolderID]={1}, [LastEdited]=#{2}# WHERE [ListID]={3}", msSQLSymbolListTable, SQLFixup(sNewFolderID), DateFormatToUS(Now), oSymbolList.ListID)
            Dim oOldFolder As CSymbolListFolder = FindFolderByID(Folders, oSymbolList.FolderID)
            Dim oNewFolder As CSymbolListFolder = FindFolderByID(Folders, sNewFolderID)
            If oOldFolder Is Nothing OrElse oNewFolder Is Nothing Then Return False

            If oOldFolder.Lists.Contains(oSymbolList) Then
                oOldFolder.Lists.Remove(oSymbolList)
            End If
            If Not oNewFolder.Lists.Contains(oSymbolList) Then
                oNewFolder.Lists.AddList(oSymbolList)
            End If
            If UpdateDBWithListInfo(sSQL, oSymbolList.ListType) Then
                oSymbolList.FolderID = sNewFolderID
                Return True
            End If
            Return False

        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Delegates to the two-argument overload with False as its second argument and returns that
    ''' result.
    ''' </summary>
    Public Function DeleteFolder(ByVal oFolder As CSymbolListFolder) As Boolean
        Dim sNativeExceptionStack As String = String.Empty
        Try
            Return DeleteFolder(oFolder, False)

        Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeExceptionStack)
            modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sNativeExceptionStack, False)

        End Try
    End Function

#End Region 'List updates

#End Region 'List Properies/Methods Open

End Class
