' Maintains a manager's folders and symbol lists by deleting, renaming, exporting, importing and
' flagging them as analyzed. Each change is written to the database through UpdateDBWithListInfo
' or the profile tables, and the in-memory Folders collection and its folders' Lists are updated
' only after the write reports success. Deletions also call goTechnicalScans.DeleteList, so
' per-list records in other tables are cleared along with the list row. Every method wraps its
' body in the same exception filter: FilterNativeException runs before the stack unwinds and fills
' sNSExcStack, so LogError can record the native stack as well. When an exception is caught, the
' method returns whatever its result held, which is False or Nothing if it was never assigned.
Option Strict Off
Option Explicit On
Imports OSUtility.modDBUtils
Imports OSUtility.modAppUtils
Imports OSUtility.modUtilityMain
Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports EldeLin.BaseMessageHandler
Imports OSEditor.modWinAPI
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class CSymbolListManager

#Region "Class Members/Events/Constructors/Destructors"



#End Region


#Region "Methods"

    ''' <summary>
    ''' Deletes a folder, the list rows under it and their scan records. bSilent skips the prompt,
    ''' and OrElse then never reads the unassigned lAnswer. The method returns True once the deletes
    ''' were issued, whether or not the folder row delete succeeded. Only a successful delete
    ''' removes the folder from Folders.
    ''' </summary>
    Public Function DeleteFolder(ByVal oFolder As CSymbolListFolder, ByVal bSilent As Boolean) As Boolean

        Dim sNSExcStack As String = String.Empty
        Try

            Dim lAnswer As MsgBoxResult
            Dim oSymbolList As CSymbolList
            Dim sSQL As String = ""
            Dim sListIDs As String = ""

            If bSilent = False Then
                If oFolder.Lists.Count > 0 Then
                    ' Wording follows the count: 1 list gives "1 list that is contained", and 3
                    ' lists give "3 lists that are contained".
                    lAnswer = NSMsgBox(String.Format("Deleting the folder '{0}' will delete the" & ControlChars.NewLine & _
                                     "{1} list{2} that {3} contained in it.  Continue?", _
                                     New Object() {oFolder.FolderName, _
                                                   oFolder.Lists.Count.ToString, _
                                                   IIf(oFolder.Lists.Count > 1, "s", ""), _
                                                   IIf(oFolder.Lists.Count > 1, "are", "is")}), _
                                     MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "OmniScan Editor")
                Else
                    lAnswer = NSMsgBox("Are you sure you want to delete the folder '" & oFolder.FolderName & "'?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "OmniScan Editor")
                End If
            End If
            If bSilent = True OrElse lAnswer = MsgBoxResult.Yes Then

                'the symbol list table must be cleared out
                sSQL = String.Format("DELETE FROM {0} WHERE [FolderID]={1}", msSQLSymbolListTable, oFolder.FolderID)
                ' List rows are deleted by FolderID first, so no list row is left pointing at a
                ' folder row that is about to be removed.
                UpdateDBWithListInfo(sSQL, EldeLin.ILanraFenList.enuListType.enuCustomList)

                'next, we must remove all records from other tables which have had their parent in the symbol list table removed
                If oFolder.Lists.Count > 0 Then
                    ' Each list's scan records are deleted through goTechnicalScans, because the
                    ' DELETE above touches only the symbol list table. sListIDs collects quoted
                    ' IDs, for example "'-5','-7'" for two lists.
                    For Each oSymbolList In oFolder.Lists
                        If sListIDs.Length > 0 Then
                            sListIDs = sListIDs & ","
                        End If
                        sListIDs = sListIDs & String.Format("'{0}'", oSymbolList.ListID)

                        goTechnicalScans.DeleteList(oSymbolList)
                    Next
                    ' The folder object is emptied after every list's scan records are gone, so it
                    ' holds no lists whose rows no longer exist.
                    oFolder.Lists.Clear()
                End If

                sSQL = String.Format("DELETE FROM {0} WHERE [FolderID] = {1}", msSQLSymbolFolderTable, oFolder.FolderID)
                ' The folder leaves Folders only if its row was deleted, which keeps memory in
                ' step with the database when the update fails.
                If UpdateDBWithListInfo(sSQL, EldeLin.ILanraFenList.enuListType.enuCustomList) = True Then
                    Me.Folders.Remove(oFolder)
                End If

                DeleteFolder = True
            Else
                DeleteFolder = False
            End If

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Removes every folder with a negative FolderID. System-type lists inside those folders are
    ''' first deleted one at a time, and then a single statement drops all such folder rows. The
    ''' result is the outcome of that final statement.
    ''' </summary>
    Public Function DeleteCustomFolders() As Boolean

        Dim sNSExcStack As String = String.Empty
        Dim sSQL As String
        Dim oFolder As CSymbolListFolder
        Dim oSymbolList As CSymbolList

        Try

            'now, let's remove all the folders...
            For Each oFolder In Folders
                If CInt(oFolder.FolderID) < 0 Then

                    'let's clear out all the symbol lists before we delete the folder
                    'we must do this because no other records in other tables will be
                    'deleted when we clear this out through a DELETE query

                    For Each oSymbolList In oFolder.Lists
                        ' The one-argument DeleteList passes bSilent False, so each matching list
                        ' raises its own confirmation before it is removed.
                        If oSymbolList.ListType = EldeLin.ILanraFenList.enuListType.enuSystemList Then
                            DeleteList(oSymbolList)
                        End If
                    Next
                End If
            Next

            sSQL = ""
            ' One statement covers every negative FolderID, including folders that contained no
            ' lists.
            sSQL = String.Format("DELETE FROM {0} WHERE [FolderID] < 0", msSQLSymbolFolderTable)
            DeleteCustomFolders = UpdateDBWithListInfo(sSQL, EldeLin.ILanraFenList.enuListType.enuCustomList)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Deletes a list with a confirmation prompt by forwarding to the two-argument overload with
    ''' bSilent False.
    ''' </summary>
    Public Function DeleteList(ByVal oSymbolList As CSymbolList) As Boolean

        Dim sNSExcStack As String = String.Empty
        Try

            DeleteList = DeleteList(oSymbolList, False)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Deletes one list and returns True only when it was removed. Custom groups go through the
    ''' groups manager with no SQL. Other lists are removed from memory and from their scan records
    ''' only after their database row is deleted.
    ''' </summary>
    Public Function DeleteList(ByVal oSymbolList As CSymbolList, ByVal bSilent As Boolean) As Boolean

        Dim sNSExcStack As String = String.Empty
        Try

            Dim oFolder As CSymbolListFolder
            Dim lAnswer As MsgBoxResult
            Dim sSQL As String

            ' The owning folder is looked up by FolderID. If none is found, the method returns
            ' False before any prompt or change.
            oFolder = FindFolderByID(Me.Folders, oSymbolList.FolderID)
            If oFolder Is Nothing Then
                'this should have never happened
                DeleteList = False
                Exit Function
            End If

            If bSilent = False Then
                lAnswer = NSMsgBox("Are you sure you want to delete the list named" & ControlChars.NewLine & "'" & oSymbolList.ListName & "'?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "OmniScan List Manager")
            End If
            If bSilent = True OrElse lAnswer = MsgBoxResult.Yes Then

                ' Custom groups have no symbol list row to delete: the group manager and the
                ' folder's Lists are the only places they are removed from.
                If oSymbolList.IsCustomGroup Then
                    goGroupsManager.RemoveGroup(oSymbolList.ListID)
                    oFolder.Lists.Remove(oSymbolList)
                    DeleteList = True
                    Exit Function
                ElseIf oSymbolList.IsOmniScan Then
                    ' For IsOmniScan lists, the list is reset and its profile analyzed flag is
                    ' cleared before the row is deleted.
                    ResetList(oSymbolList)
                    SetProfileListAnalyzed(oSymbolList.ListID, False)
                End If

                'the symbol list table must be cleared out
                sSQL = String.Format("DELETE FROM [{0}] WHERE [ListID]={1}", msSQLSymbolListTable, oSymbolList.ListID)
                ' If the row delete fails, neither the scan records nor the folder's Lists are
                ' touched, and execution falls through to return False.
                If UpdateDBWithListInfo(sSQL, oSymbolList.ListType) = True Then
                    goTechnicalScans.DeleteList(oSymbolList)
                    oFolder.Lists.Remove(oSymbolList)
                    DeleteList = True
                    Exit Function
                End If
            End If
            DeleteList = False

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Deletes every symbol list row with a negative ListID in one statement. The in-memory folders
    ''' and lists are left as they are, so callers must refresh them separately.
    ''' </summary>
    Public Function DeleteCustomLists() As Boolean

        Dim sNSExcStack As String = String.Empty
        Try

            Dim sSQL As String = ""
            sSQL = String.Format("DELETE FROM {0} WHERE [ListID] < 0", msSQLSymbolListTable)
            DeleteCustomLists = UpdateDBWithListInfo(sSQL, EldeLin.ILanraFenList.enuListType.enuCustomList)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Copies a list's symbols into a file-based "My" list whose name is "My " followed by the list
    ''' name converted by CFileDatabase.SymbolToFile. Symbols are grouped by subgroup name. On
    ''' success, sNewListId receives that name, and bAlreadyExists reports whether a list of that
    ''' name was already there.
    ''' </summary>
    Public Function DuplicateMySymbolsList(ByVal oList As CSymbolList, ByRef bAlreadyExists As Boolean, ByRef sNewListId As String) As Boolean

        Dim sNSExcStack As String = String.Empty
        Try

            Dim eResult As MsgBoxResult
            Dim sFileListName As String = "My " & CFileDatabase.SymbolToFile(oList.ListName)
            Dim oExistingList As CSymbolList
            Dim oCustomGrpMgr As CCustomGroupManager
            Dim colSymbols() As EldeLin.tSymbol
            Dim nNumSymbols As Integer
            Dim nMinGroup As Integer
            Dim nMaxGroup As Integer
            Dim sSubGroupName As String
            Dim oSymbol As CNSSymbol

            oExistingList = goSymbolListManager.FindListByName(sFileListName)

            bAlreadyExists = oExistingList IsNot Nothing

            If bAlreadyExists = True Then

                eResult = MsgBox(TL("%1 list already exists. Would you like to overwrite it?", sFileListName), _
                                       MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, _
                                       TL("List Already Exists"))

                ' No and Cancel both return False and leave the existing list untouched, with
                ' bAlreadyExists still True.
                If eResult <> MsgBoxResult.Yes Then
                    DuplicateMySymbolsList = False
                    Exit Function
                End If
            End If

            'zap the xml file. Note that now the name of the group manager is hard-coded...
            oCustomGrpMgr = New CCustomGroupManager
            ' The group file lives under UserAppPath in "My Symbols". Removing all groups and
            ' saving at once empties any previous contents before the copy is built.
            oCustomGrpMgr.Initialize(UserAppPath & "\My Symbols\" & sFileListName)
            'now we need to save all my custom symbols and subgroups to the custom group manager
            oCustomGrpMgr.RemoveAllGroups(False)
            oCustomGrpMgr.Save()

            If Not goProfileIni Is Nothing Then
                ' Bounds come from the profile section "<ListName>_Settings" and default to 0. If
                ' goProfileIni is Nothing, both stay 0 before being passed on.
                nMinGroup = goProfileIni.LoadData(oList.ListName & "_" & "Settings", "MinGroup", 0)
                nMaxGroup = goProfileIni.LoadData(oList.ListName & "_" & "Settings", "MaxGroup", 0)
            End If
            ' The array and count left in colSymbols and nNumSymbols drive the loop below. A count
            ' of 0 produces an empty file, which is still registered.
            oList.GetSymbolsMinMaxGroup(colSymbols, nNumSymbols, nMinGroup, nMaxGroup)
            'create the sub groups
            For i As Integer = 0 To nNumSymbols - 1
                sSubGroupName = goFundamentalScans.GetSubGroupName(colSymbols(i).sSubGroup)
                ' Symbols with no subgroup name are gathered under "Misc Group".
                If sSubGroupName.Length = 0 Then
                    sSubGroupName = "Misc Group"
                End If
                ' A group is created the first time its name appears. Later symbols with the same
                ' subgroup are appended to it.
                If oCustomGrpMgr.GroupExists(sSubGroupName) = False Then
                    oCustomGrpMgr.AddGroup(sSubGroupName, sSubGroupName)
                End If
                oSymbol = New CNSSymbol(colSymbols(i).sSymbol, colSymbols(i).sCountry, colSymbols(i).sExchange, colSymbols(i).nSymbolType)
                oCustomGrpMgr.Groups(sSubGroupName).AddSymbol(oSymbol)
            Next i
            ' A second save writes the filled groups. The first save only cleared the file.
            oCustomGrpMgr.Save()

            goSymbolListManager.AddMySymbolsList(sFileListName)

            sNewListId = sFileListName

            DuplicateMySymbolsList = True

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Sets a list's analyzed flag in the profile and in memory, then rebuilds the combined
    ''' analyzed list. The method returns False and changes nothing when no user database is set.
    ''' </summary>
    Public Function UpdateAnalyzed(ByVal oSymbolList As CSymbolList, ByVal bIsAnalyzed As Boolean) As Boolean

        Dim sNSExcStack As String = String.Empty
        Try


            If Me.msUserDatabase.Length = 0 Then
                UpdateAnalyzed = False
                Exit Function
            End If

            SetProfileListAnalyzed(oSymbolList.ListID, bIsAnalyzed)
            oSymbolList.IsAnalyzed = bIsAnalyzed
            UpdateAllAnalyzedList()
            UpdateAnalyzed = True

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Rewrites the profile's analyzed flags from the in-memory IsAnalyzed values. Every row is
    ''' cleared first, then each list that is currently analyzed is set again. Nothing happens when
    ''' no user database is set.
    ''' </summary>
    Public Sub SaveAnalyzedLists()

        Dim sNSExcStack As String = String.Empty
        Try

            If Me.msUserDatabase.Length = 0 Then
                Exit Sub
            End If
            goGlobals.gdbProfile.Execute("UPDATE " & msProfileListTable & " SET [IsAnalyzed] = 0")
            ' The recordset is reopened after the bulk UPDATE so it reflects the cleared flags.
            ' Setting Index on a DAO table-type recordset is what allows Seek on it.
            mrsProfileLists.Close()
            mrsProfileLists = goGlobals.gdbProfile.OpenRecordset(msProfileListTable, dao.RecordsetTypeEnum.dbOpenTable)
            mrsProfileLists.Index = "ListIdIndex"

            Dim colListRS As CSymbolListCollection = GetLists(True, "")

            'first set all lists to be not analyzed and then set the ones from get lists as analyzed
            'lists in the get lists should be all analyzed = true (GetLists(True)
            For Each oList As CSymbolList In colListRS
                ' The list with ID "1" and lists marked IsAlwaysAnalyzed are skipped, so their
                ' flags stay at the 0 written above.
                If oList.ListID <> "1" Then
                    If oList.IsAlwaysAnalyzed = False Then
                        SetProfileListAnalyzed(oList.ListID, True)
                    End If
                End If
            Next
            ' The combined analyzed list is rebuilt once, after all flags are written.
            UpdateAllAnalyzedList()

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Sub

    ''' <summary>
    ''' Renames a folder in the database and then in memory. It returns False for a blank name, for
    ''' a name already used by another folder, or when the update fails.
    ''' </summary>
    Public Function RenameFolder(ByVal oFolder As CSymbolListFolder, ByVal sNewName As String) As Boolean

        Dim sNSExcStack As String = String.Empty
        Try

            Dim sSQL As String
            Dim bNameChangesOnly As Boolean

            ' A new name that differs only in case, such as "Tech" to "TECH", skips the uniqueness
            ' check so a folder can be recased.
            bNameChangesOnly = (String.Compare(sNewName, oFolder.FolderName, True) = 0)

            If sNewName.Trim.Length = 0 Then
                NSMsgBox("The OmniScan Folder name must contain one or more alphanumeric characters.", MsgBoxStyle.OkOnly, "OmniScan Folder Edit")
                RenameFolder = False
                Exit Function
            End If

            If bNameChangesOnly = True OrElse FolderNameExists(Folders, sNewName) = False Then
                ' SQLFixup is applied to the name before it is placed inside the quoted SQL
                ' literal.
                sSQL = String.Format("UPDATE [{0}] SET [FolderName]='{1}' WHERE [FolderID]={2}", _
                                    msSQLSymbolFolderTable, SQLFixup(sNewName), oFolder.FolderID)


                ' On failure the method exits with its result still False and keeps the old
                ' in-memory name.
                If UpdateDBWithListInfo(sSQL, EldeLin.ILanraFenList.enuListType.enuCustomList) = False Then
                    'error occurred
                    Exit Function
                End If
                oFolder.FolderName = sNewName
                RenameFolder = True
            Else
                NSMsgBox(TL(String.Format("The folder name '{0}' has already been used.{1}{1}Please select a unique name.", sNewName, vbCrLf)), MsgBoxStyle.Exclamation, "OmniScan")
                RenameFolder = False
            End If

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Renames a list. Custom groups are renamed through the groups manager. Other lists get their
    ''' row's name and LastEdited updated, and the in-memory name changes only after the update
    ''' succeeds.
    ''' </summary>
    Public Function RenameList(ByVal oSymbolList As CSymbolList, ByVal sNewName As String) As Boolean

        Dim sNSExcStack As String = String.Empty
        Try

            Dim sSQL As String
            Dim bNameChangesOnly As Boolean

            bNameChangesOnly = (String.Compare(sNewName, oSymbolList.ListName, True) = 0)

            If sNewName.Trim.Length = 0 Then
                NSMsgBox("The new name must contain one or more alphanumeric characters.", MsgBoxStyle.OkOnly, "OmniScan List Edit")
                RenameList = False
                Exit Function
            End If

            ' A custom group name must be unused both among groups and among list names. The
            ' case-only exemption below does not apply to this branch.
            If oSymbolList.IsCustomGroup Then
                If goGroupsManager.GroupNameExists(sNewName) OrElse ListNameExists(sNewName) Then
                    NSMsgBox(TL(String.Format("The Custom Group name '{0}' has already been used.{1}{1}Please select a unique name.", sNewName, vbCrLf)), MsgBoxStyle.Exclamation, "Custom Group Edit")
                    RenameList = False
                Else
                    goGroupsManager.Groups.Item(oSymbolList.ListID).Rename(sNewName)
                    ' The in-memory name is taken back from the group's DisplayName rather than
                    ' from sNewName, so it matches what the group manager stored.
                    oSymbolList.ListName = goGroupsManager.Groups.Item(oSymbolList.ListID).DisplayName
                    RenameList = True
                End If
                Exit Function
            End If


            If bNameChangesOnly = True OrElse ListNameExists(sNewName) = False Then
                ' LastEdited is stamped with the current time, formatted by DateFormatToUS and
                ' wrapped in # delimiters as a date literal.
                sSQL = String.Format("UPDATE [{0}] SET [ListName]='{1}', [LastEdited]=#{3}#" & _
                                    "WHERE [ListID]={2}", _
                                    msSQLSymbolListTable, SQLFixup(sNewName), oSymbolList.ListID, DateFormatToUS(Now))

                ' On failure the method exits with its result still False, and the list keeps its
                ' old name.
                If UpdateDBWithListInfo(sSQL, oSymbolList.ListType) = False Then
                    'error occurred
                    Exit Function
                End If
                oSymbolList.ListName = sNewName
                RenameList = True
            Else
                NSMsgBox(TL(String.Format("The list name '{0}' has already been used.{1}{1}Please select a unique name.", sNewName, vbCrLf)), MsgBoxStyle.Exclamation, "OmniScan")
                RenameList = False
            End If

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Exports one list by wrapping it in a single-item collection for ExportSymbolLists, passing
    ''' False as its second argument. The result is that call's result.
    ''' </summary>
    Public Function ExportList(ByVal oSymbolList As CSymbolList) As Boolean

        Dim sNSExcStack As String = String.Empty
        Try

            Dim colLists As CSymbolListCollection

            colLists = New CSymbolListCollection

            colLists.AddList(oSymbolList)

            ExportList = ExportSymbolLists(colLists, False)
            colLists = Nothing

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Backs up the user's own folders: those with a negative FolderID that are not custom group,
    ''' static or OmniVest folders. The method returns False without calling BackupSymbolLists when
    ''' no folder qualifies.
    ''' </summary>
    Public Function ExportAllCustomLists(ByVal bManual As Boolean) As Boolean

        Dim sNSExcStack As String = String.Empty
        Try

            Dim colFolders As CSymbolListFolderCollection
            Dim oFolder As CSymbolListFolder
            Dim bAnswer As Boolean

            colFolders = New CSymbolListFolderCollection

            For Each oFolder In Folders
                If oFolder.IsCustomGroupFolder = False AndAlso _
                    oFolder.IsStaticFolder = False AndAlso _
                    oFolder.IsOmniVestFolder = False AndAlso _
                    CInt(oFolder.FolderID) < 0 Then

                    colFolders.AddFolder(oFolder)
                End If
            Next

            bAnswer = False
            If colFolders.Count > 0 Then
                ' bManual is passed straight through, and the method's result is whatever
                ' BackupSymbolLists returns.
                bAnswer = BackupSymbolLists(colFolders, bManual)
            End If

            colFolders = Nothing
            oFolder = Nothing

            ExportAllCustomLists = bAnswer

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Imports a list into oFolder through ImportSymbolList and returns the new list. It returns
    ''' Nothing if an exception is caught.
    ''' </summary>
    Public Function ImportList(ByVal oFolder As CSymbolListFolder) As CSymbolList

        Dim sNSExcStack As String = String.Empty
        Try

            ImportList = ImportSymbolList(oFolder)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function


    ''' <summary>
    ''' Collects lists from every folder, optionally only the analyzed ones and only those whose
    ''' BasedOn matches sBasedOn, ignoring case. An empty sBasedOn disables that filter.
    ''' </summary>
    Public Function GetLists(ByVal bAnalyzedOnly As Boolean, ByVal sBasedOn As String) As CSymbolListCollection

        Dim sNSExcStack As String = String.Empty
        Try

            Dim colLists As CSymbolListCollection
            Dim oFolder As CSymbolListFolder
            Dim oList As CSymbolList

            colLists = New CSymbolListCollection

            For Each oFolder In Folders
                For Each oList In oFolder.Lists
                    'if this list is analyzed then include it
                    If bAnalyzedOnly = False OrElse oList.IsAnalyzed = True Then
                        If sBasedOn = "" OrElse String.Compare(oList.BasedOn, sBasedOn, True) = 0 Then
                            colLists.AddList(oList)
                        End If
                    End If
                    ' Each list is asked for its nested lists whether or not it passed the filters
                    ' itself, so a child can be included while its parent is left out.
                    oList.GetLists(colLists, bAnalyzedOnly, sBasedOn)
                Next
            Next

            GetLists = colLists

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Finds the start list by ID across all folders and links it through the object overload. It
    ''' returns False when no list has that ID.
    ''' </summary>
    Public Function AddStartList(ByVal oSymbolList As CSymbolList, ByVal sSymbolListID As String) As Boolean

        Dim sNSExcStack As String = String.Empty
        Try

            Dim oSymbolList2 As CSymbolList

            'First find the list to add
            oSymbolList2 = FindListByID(Me.Folders, sSymbolListID)
            If oSymbolList2 IsNot Nothing Then
                AddStartList = AddStartList(oSymbolList, oSymbolList2)
            Else
                AddStartList = False
            End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Links oStartList into oSymbolList and then persists it with UpdateOmniScript. The result
    ''' depends only on that save.
    ''' </summary>
    Public Function AddStartList(ByVal oSymbolList As CSymbolList, ByVal oStartList As CSymbolList) As Boolean

        Dim sNSExcStack As String = String.Empty
        Try

            'Now add the profile list to our link list.
            oSymbolList.AddStartList(oStartList)
            AddStartList = UpdateOmniScript(oSymbolList, False)

        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function

    ''' <summary>
    ''' Finds the start list by ID across all folders and unlinks it through the object overload. It
    ''' returns False when no list has that ID.
    ''' </summary>
    Public Function DeleteStartList(ByVal oSymbolList As CSymbolList, ByVal sSymbolListID As String) As Boolean

        Dim sNSExcStack As String = String.Empty
        Try

            Dim oSymbolList2 As CSymbolList

            'Find the list to delete
            oSymbolList2 = FindListByID(Me.Folders, sSymbolListID)
            If oSymbolList2 IsNot Nothing Then
                DeleteStartList = DeleteStartList(oSymbolList, oSymbolList2)
            Else
                'error
                DeleteStartList = False
            End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNSExcStack)

            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbNewLine & vbNewLine & _
                                                       "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                                       sNSExcStack, False)

        End Try

    End Function

#End Region

End Class
