' Manages symbol lists and their storage in the list databases. It allocates new list and folder
' IDs with DAO queries, pushes criteria-rule edits into every list that uses a rule, and rebuilds
' start-list objects from their stored info. It also builds WHERE-clause text for each kind of
' analyzed list by joining list SQL with OR, and drops list columns from the Symbols table before
' compacting the database. Finally, it deletes stale rows from the profile lists recordset. The
' methods share Folders, the DAO/OleDb database objects and the profile recordset, so calls that
' release or reopen databases bracket the schema changes.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices
Imports RaltaTra.modOmniScan
Imports Microsoft.VisualBasic.ControlChars

Imports EldeLin
Imports EldeLin.modAppDir
Imports EldeLin.modOTError

Imports OSUtility.modDBUtils
Imports OSUtility.modAppUtils
Imports OSUtility.modDateTime
Imports OSUtility.modFiles
Imports OSUtility.modPath
Imports OSUtility.modNumerics

Partial Public Class CSymbolListManager

#Region " SQL SERVER VARIABLES "

#End Region

#Region " PROFILE VARIABLES "

#End Region

#Region " RECORDSET VARIABLES "

#End Region

#Region " FOLDER ACCESS ROUTINES "

    ''' <summary>
    ''' Custom groups take IDs that count down from -1, and all other lists and folders take IDs
    ''' that count up from 1. bForList chooses ListID in the list table or FolderID in the folder
    ''' table. The aggregate query returns a single row, so the loop leaves vID holding that row's
    ''' value, which is DBNull when the table is empty.
    ''' </summary>
    Private Function GetNewID_DAO(ByVal bForList As Boolean, ByVal nListType As EldeLin.ILanraFenList.enuListType) As Integer
        Dim rs As dao.Recordset
        Dim sSQL As String
        Dim vID As Object = System.DBNull.Value
        Dim nID As Integer = 0

        sSQL = String.Format("SELECT {0}([{1}]) As NewID FROM [{2}]", CStr(IIf(nListType = EldeLin.ILanraFenList.enuListType.enuCustomGroup, "MIN", "MAX")), CStr(IIf(bForList, "ListID", "FolderID")), CStr(IIf(bForList, msSQLSymbolListTable, msSQLSymbolFolderTable)))
        rs = DAOSystemLists.OpenRecordset(sSQL)
        Try
            Do Until rs.EOF
                vID = rs.Fields("NewID").Value
                rs.MoveNext()
            Loop
        Finally
            rs.Close()
        End Try

        ' Worked cases: a custom group whose MIN is -5 gets -6, and a MIN of 0, a positive MIN or
        ' NULL gives -1. For other types, a MAX of 7 gives 8, and a MAX below 1 or NULL gives 1.
        If nListType = EldeLin.ILanraFenList.enuListType.enuCustomGroup Then
            If IsDBNull(vID) OrElse CInt(vID) > -1 Then
                nID = -1
            Else
                nID = CInt(vID) - 1
            End If
        Else
            If IsDBNull(vID) OrElse CInt(vID) < 1 Then
                nID = 1
            Else
                nID = CInt(vID) + 1
            End If
        End If

        Return nID
    End Function

#End Region

#Region " EXPRESSION LIST FUNCTIONS "

    'Update the custom list name 
    Sub RenameSavedCriteriaRule(ByVal sOldName As String, ByVal sNewName As String)
        Dim sMsg As String = String.Empty
        Dim oFolder As CSymbolListFolder
        Dim oList As CSymbolList
        Dim oCriteriaRule As CCriteriaRule
        Dim bUpdate As Boolean

        Try

            ' Every list in every folder is scanned, so a rule name shared by several lists is
            ' renamed in each of them.
            For Each oFolder In Folders
                For Each oList In oFolder.Lists
                    ' The flag is reset for each list, so only lists that actually held the rule
                    ' are rewritten.
                    bUpdate = False

                    For Each oCriteriaRule In oList.CriteriaRules
                        If oCriteriaRule.Name = sOldName Then
                            oCriteriaRule.Name = sNewName
                            bUpdate = True
                        End If
                    Next

                    'Lists will be in Sync 
                    'No need to update DB again
                    If bUpdate Then UpdateOmniScript(oList, False)
                Next oList
            Next oFolder

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            ' Only exceptions accepted by FilterNativeException reach this handler, which also
            ' fills sMsg with native details. Other exceptions pass up to the caller.
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

    'Update the custom list expression 
    Sub UpdateSavedCriteriaRule(ByVal sOldName As String, ByVal oNewCriteriaRuleDefinition As CCriteriaRule)
        Dim sMsg As String = String.Empty
        Dim oFolder As CSymbolListFolder
        Dim oList As CSymbolList
        Dim oCriteriaRule As CCriteriaRule
        Dim bUpdate As Boolean
        Dim sErrInfoMsg As String

        Try

            For Each oFolder In Folders
                For Each oList In oFolder.Lists
                    bUpdate = False

                    For Each oCriteriaRule In oList.CriteriaRules
                        If oCriteriaRule.Name = sOldName Then
                            ' The new definition is copied into the existing rule object rather
                            ' than replacing it, so anything else holding that instance sees the
                            ' change.
                            oNewCriteriaRuleDefinition.CopyTo(oCriteriaRule, True)
                            bUpdate = True
                        End If
                    Next

                    ' Changing a rule's definition changes which symbols match, so the list is
                    ' re-analyzed after its script is rewritten.
                    If bUpdate Then
                        UpdateOmniScript(oList, False)
                        AnalyzeList(oList, True, True, False, sErrInfoMsg)
                    End If
                Next oList
            Next oFolder

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

    'Update the custom list expression 
    Sub UpdateSavedCriteriaRuleFormula(ByVal sOldName As String, ByVal sNewFormula As String)
        Dim sMsg As String = String.Empty
        Dim oFolder As CSymbolListFolder
        Dim oList As CSymbolList
        Dim oCriteriaRule As CCriteriaRule
        Dim bUpdate As Boolean
        Dim sErrInfoMsg As String

        Try

            For Each oFolder In Folders
                For Each oList In oFolder.Lists
                    bUpdate = False

                    For Each oCriteriaRule In oList.CriteriaRules
                        If oCriteriaRule.Name = sOldName Then
                            ' Only the rule text changes here, but that still alters the list's
                            ' matches, which is why AnalyzeList follows below.
                            oCriteriaRule.RuleText = sNewFormula
                            bUpdate = True
                        End If
                    Next

                    'Lists will be in Sync 
                    'No need to update DB again
                    If bUpdate Then
                        UpdateOmniScript(oList, False)
                        AnalyzeList(oList, True, True, False, sErrInfoMsg)
                    End If
                Next oList
            Next oFolder

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

    'Update the custom list expression 
    Sub UpdateSavedCriteriaRuleDescription(ByVal sRuleName As String, ByVal sDescription As String)
        Dim sMsg As String = String.Empty
        Dim oFolder As CSymbolListFolder
        Dim oList As CSymbolList
        Dim oCriteriaRule As CCriteriaRule
        Dim bUpdate As Boolean

        Try
            For Each oFolder In Folders
                For Each oList In oFolder.Lists

                    ' Rules are matched by name, and each match gets the new description.
                    For Each oCriteriaRule In oList.CriteriaRules
                        If oCriteriaRule.Name = sRuleName Then
                            oCriteriaRule.Description = sDescription
                            bUpdate = True
                        End If
                    Next

                    'Lists will be in Sync 
                    'No need to update DB again
                    If bUpdate Then UpdateOmniScript(oList, False)
                Next oList
            Next oFolder

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

#End Region

#Region " START LIST ROUTINES "

    ''' <summary>
    ''' Converts the start lists of every list, not only custom ones.
    ''' </summary>
    Private Sub ConvertStartListsToObjects(ByVal colFolders As CSymbolListFolderCollection)
        ConvertStartListsToObjects(colFolders, False)
    End Sub

    Private Sub ConvertStartListsToObjects(ByVal colFolders As CSymbolListFolderCollection, _
        ByVal bCustomListsOnly As Boolean)
        Dim oFolder As CSymbolListFolder
        Dim oList As CSymbolList
        Dim oStartList As CSymbolList

        ' A Nothing collection falls back to the manager's own Folders.
        If colFolders Is Nothing Then colFolders = Me.Folders

        For Each oFolder In colFolders
            For Each oList In oFolder.Lists

                ' With bCustomListsOnly set, only user lists are rebuilt: not a custom group, not
                ' OmniVest, and with a negative ListID. For example "-3" qualifies and "5" does
                ' not. CInt requires ListID to be numeric text.
                If bCustomListsOnly = False OrElse (oList.IsCustomGroup = False AndAlso oList.IsOmniVest = False AndAlso CInt(oList.ListID) < 0) Then

                    'Clear out any existing start lists
                    oList.StartLists.Clear()

                    'Add any start lists
                    For Each aStartList As CStartListInfo In oList.StartListsInfo
                        ' A start list tied to a profile is built fresh from that profile's
                        ' results. Otherwise it is looked up by ID within the same folder
                        ' collection.
                        If aStartList.Profile <> String.Empty Then
                            oStartList = Me.CreateMySymbolsListFromProfile(aStartList.Id, aStartList.Name, aStartList.Profile)
                        Else
                            oStartList = FindListByID(colFolders, aStartList.Id)
                        End If

                        ' A start list that cannot be resolved is logged and skipped, so the list
                        ' keeps only its resolvable start lists.
                        If oStartList Is Nothing Then
                            LogMsg("ConvertStartListsToObjects", " {0}/{1}/{2}: No list for this ListID.", aStartList.Id, aStartList.Name, aStartList.Profile)
                        Else
                            oList.StartLists.AddList(oStartList)
                        End If
                    Next

                End If
            Next oList
        Next oFolder

    End Sub

    'Added to cache criteria rules with My Symbols profile
    Private Function CreateMySymbolsListFromProfile(ByVal sStartListID As String, ByVal sStartListName As String, ByVal sProfile As String) As CSymbolList
        ' Returns Nothing when the profile has no .otp file under the user's Profiles folder, and
        ' ConvertStartListsToObjects then logs and skips it.
        Dim oMySymbolsList As CSymbolList = New CSymbolList(sStartListName)
        Dim iCount As Integer

        'Make sure it's a real profile result name
        If Not System.IO.File.Exists(UserAppPath & "\Profiles\" & sProfile & ".otp") Then Return Nothing

        oMySymbolsList.ListID = sStartListID

        ' Defaults are applied as a static list first, and the flags below then override them,
        ' making the list always analyzed, fixed and read-only.
        oMySymbolsList.SetDefaultProperties(EldeLin.ILanraFenList.enuListType.enuStaticSymbolList)

        oMySymbolsList.IsAlwaysAnalyzed = True
        oMySymbolsList.IsDeletable = False
        oMySymbolsList.IsEditable = False
        oMySymbolsList.Profile = sProfile
        ' The filter uses * wildcards around pipe delimiters. For ListID 12 it matches StaticLists
        ' values containing "|12|", such as "|3|12|40|", but not "|112|".
        oMySymbolsList.SQLText = "[StaticLists] LIKE '*|" & oMySymbolsList.ListID & "|*'"
        ' iCount is passed into GetStaticListSymbols and then copied into Count.
        GetStaticListSymbols(oMySymbolsList, False, Nothing, iCount)
        oMySymbolsList.Count = iCount

        Return oMySymbolsList

    End Function

#End Region

#Region " LANRAFEN RESULT SUPPORT ROUTINES "

    ''' <summary>
    ''' Builds one OR-joined filter for scan lists. Ordinary lists contribute their own SQL, and
    ''' industry-group lists contribute their FolderLookupID to IN lists on the matching column. If
    ''' the handler catches an exception, the function ends without a Return and yields Nothing.
    ''' </summary>
    Function GetScanListsAnalyzedSQL() As String
        Dim sMsg As String = String.Empty
        Dim oList As CSymbolList
        Dim colLists As CSymbolListCollection
        Dim sSQL, sMGCSectors, sMGIGroups, sMGSubGroups, sMGSectors, sMGGroups, sZGSubGroups As String
        Dim FIND_TEXT As System.StringComparison
        Dim j As Boolean

        Try
            sSQL = ""
            sMGCSectors = String.Empty
            sMGIGroups = String.Empty
            sMGSubGroups = String.Empty
            sMGSectors = String.Empty
            sMGGroups = String.Empty
            sZGSubGroups = String.Empty

            colLists = GetLists(True, "")
            For Each oList In colLists
                'Note: LANRAFEN list is treated normally and account for portfolio rule and excluded symbols rule
                If oList.ListID <> "1" Then
                    ' The skipped kinds (empty SQL, always analyzed, custom groups, static and
                    ' OmniVest) are covered by the other Get...AnalyzedSQL functions or need no
                    ' scan filter.
                    If oList.SQLText.Trim() = "" Then
                        'Do nothing.  This is for company list for the time being 
                    ElseIf oList.IsAlwaysAnalyzed Then
                        'Company lists, position list, etc, do nothing
                    ElseIf oList.IsCustomGroup Then
                        'Do nothing.  
                    ElseIf oList.IsStatic OrElse oList.IsOmniVest Then
                        'MySymbols
                    ElseIf oList.IsIndustryGroup Then
                        FIND_TEXT = System.StringComparison.OrdinalIgnoreCase
                        '30-3.3 TFS#1350
                        'Sector, Groups and Subgroups
                        j = True
                        ' Because j is True, each Select tests only the condition inside it. The
                        ' text checks come first, in the order ZGSector, ZGGroup, ZGSubGroup, and
                        ' only lists that mention none of them fall through to the numeric ranges.
                        Select Case (j = (oList.SQLText.IndexOf("ZGSector", 0, FIND_TEXT) >= 0))
                            ' IIf leaves out the comma before the first ID, so three sector IDs
                            ' build "4,7,9".
                            Case True : sMGSectors &= CStr(IIf(sMGSectors.Length = 0, "", ",")) & oList.FolderLookupID
                            Case Else
                                Select Case (j = (oList.SQLText.IndexOf("ZGGroup", 0, FIND_TEXT) >= 0))
                                    Case True : sMGGroups &= CStr(IIf(sMGGroups.Length = 0, "", ",")) & oList.FolderLookupID
                                    Case Else
                                        Select Case (j = (oList.SQLText.IndexOf("ZGSubGroup", 0, FIND_TEXT) >= 0))
                                            Case True : sZGSubGroups &= CStr(IIf(sZGSubGroups.Length = 0, "", ",")) & oList.FolderLookupID
                                            Case Else
                                                ' Ranges by FolderLookupID: below 10 goes to MGSECT,
                                                ' 10 to 99 to MG_IG2, and 100 to 999 to MG_IG3.
                                                ' Values of 1000 and above are added nowhere. For
                                                ' example, ID 45 with no ZG text ends up in "MG_IG2
                                                ' IN (45)". CInt requires a numeric ID.
                                                Select Case (j = (CInt(oList.FolderLookupID) < 10))
                                                    Case True : sMGCSectors &= CStr(IIf(sMGCSectors.Length = 0, "", ",")) & oList.FolderLookupID
                                                    Case Else
                                                        Select Case (j = (CInt(oList.FolderLookupID) < 100))
                                                            Case True : sMGIGroups &= CStr(IIf(sMGIGroups.Length = 0, "", ",")) & oList.FolderLookupID
                                                            Case Else
                                                                Select Case (j = (CInt(oList.FolderLookupID) < 1000))
                                                                    Case True : sMGSubGroups &= CStr(IIf(sMGSubGroups.Length = 0, "", ",")) & oList.FolderLookupID
                                                                    Case Else
                                                                End Select
                                                        End Select
                                                End Select
                                        End Select
                                End Select
                        End Select

                    Else
                        sSQL &= "( " & oList.SQLText & " ) OR "
                    End If
                End If
            Next

            'IG lists 
            If sMGCSectors.Length > 0 Then
                ' Each non-empty IN list becomes one more OR term, added after all the per-list
                ' SQL terms.
                sSQL = sSQL & "( MGSECT IN (" & sMGCSectors & ") ) OR "
            End If
            If sMGIGroups.Length > 0 Then
                sSQL = sSQL & "( MG_IG2 IN (" & sMGIGroups & ") ) OR "
            End If
            If sMGSubGroups.Length > 0 Then
                sSQL = sSQL & "( MG_IG3 IN (" & sMGSubGroups & ") ) OR "
            End If
            If sMGSectors.Length > 0 Then
                sSQL = sSQL & "( ZGSector IN (" & sMGSectors & ") ) OR "
            End If
            If sMGGroups.Length > 0 Then
                sSQL = sSQL & "( ZGGroup IN (" & sMGGroups & ") ) OR "
            End If
            If sZGSubGroups.Length > 0 Then
                sSQL = sSQL & "( ZGSubGroup IN (" & sZGSubGroups & ") ) OR "
            End If

            ' Every term ends with " OR ", so the last four characters are removed. For example "(
            ' A ) OR ( B ) OR " becomes "( A ) OR ( B )". With no terms the result is "".
            If sSQL.Length > 0 Then sSQL = sSQL.Remove(sSQL.Length - 4, 4) 'Strip off last OR.
            Return sSQL

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Function

    <CLSCompliant(False)> _
    Function GetScanListsAnalyzedSQL(ByVal dbProfile As dao.Database) As String 'Note: Scan lists SQL is only used by 30.x
        Dim sMsg As String = String.Empty
        Dim oList As CSymbolList
        Dim rsProfiles As dao.Recordset
        Dim sSQL As String

        Try
            sSQL = String.Format("SELECT * FROM {0} WHERE [IsAnalyzed] <> 0", msProfileListTable)
            rsProfiles = dbProfile.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenForwardOnly)
            Try
                ' An empty recordset returns "" at once, and the Finally below still closes it.
                If rsProfiles.BOF And rsProfiles.EOF Then _
                    Return ""

                sSQL = ""
                Do While Not rsProfiles.EOF
                    ' Rows whose ListId matches no list in Folders are skipped, as are list "1"
                    ' and the same list kinds excluded by the parameterless overload.
                    oList = FindListByID(Folders, CStr(rsProfiles.Fields("ListId").Value))
                    If Not oList Is Nothing AndAlso oList.ListID <> "1" AndAlso oList.SQLText.Trim() <> "" AndAlso _
                        oList.IsAlwaysAnalyzed = False AndAlso oList.IsCustomGroup = False AndAlso oList.IsStatic = False AndAlso oList.IsOmniVest = False Then
                        sSQL = sSQL & "( " & oList.SQLText & " ) OR "
                    End If
                    rsProfiles.MoveNext()
                Loop

            Finally
                rsProfiles.Close()
            End Try

            'Strip off last OR.
            If sSQL.Length > 0 Then sSQL = sSQL.Remove(sSQL.Length - 4, 4)
            Return sSQL

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Function

    Function GetCustomGroupsAnalyzedSQL() As String
        Dim sMsg As String = String.Empty
        Dim oFolder As CSymbolListFolder
        Dim sSQL As String = ""
        Dim oList As CSymbolList

        Try
            'Get out if not authorized for user
            If goSecurity.AuthorizedGroupTrader() = False Then
                Return ""
            End If

            'Get the children 
            oFolder = Me.GetMyGroupsFolder(Folders)

            ' Only lists in the My Groups folder are looked at.
            For Each oList In oFolder.Lists
                If Not oList Is Nothing Then
                    If oList.IsCustomGroup AndAlso oList.IsAnalyzed AndAlso oList.SQLText.Trim() <> "" Then
                        ' The separator goes before every term except the first, so no trailing OR
                        ' has to be trimmed.
                        If sSQL.Length > 0 Then sSQL = sSQL & " OR "
                        sSQL = sSQL & "( " & oList.SQLText & " )"
                    End If
                End If
            Next

            Return sSQL

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Function

    Function GetPositionsListsAnalyzedSQL() As String
        Dim sMsg As String = String.Empty
        Dim oList As CSymbolList
        Dim sSQL As String

        Try
            sSQL = ""

            ' Only the list with ID "2" is used. If it is not found, the result is "".
            oList = FindListByID(Folders, "2")
            If Not oList Is Nothing Then
                sSQL = sSQL & "( " & oList.SQLText & " )"
            End If

            Return sSQL

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Function

    Function GetStaticListsAnalyzedSQL() As String
        Dim sMsg As String = String.Empty
        Dim oFolder As CSymbolListFolder
        Dim oList As CSymbolList
        Dim sSQL As String

        Try
            'Get the children 
            oFolder = Me.GetMySymbolsFolder(Folders)

            sSQL = ""

            ' Only the My Symbols folder is searched, and of its lists only analyzed static or
            ' OmniVest lists with non-empty SQL are joined.
            For Each oList In oFolder.Lists
                If Not oList Is Nothing Then
                    If oList.IsStatic OrElse oList.IsOmniVest Then
                        If oList.IsAnalyzed AndAlso oList.SQLText.Trim() <> "" Then
                            If sSQL.Length > 0 Then sSQL = sSQL & " OR "
                            sSQL = sSQL & "( " & oList.SQLText & " )"
                        End If
                    End If
                End If
            Next

            Return sSQL

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Function

#End Region

#Region " CLEANUP ROUTINES "

    ''' <summary>
    ''' Collects the list columns of the Symbols table and returns True if it found any.
    ''' colDelFields is replaced with a new collection on every call, so the caller always gets a
    ''' fresh set.
    ''' </summary>
    Private Function CleanupListFields(ByRef colDelFields As StringCollection) As Boolean
        Dim sColumn As String
        Dim sNumber As String
        Dim oRow As DataRow

        ' The four OLE DB Columns restrictions are catalog, schema, table and column. Only the
        ' table is set, so every column of Symbols is returned.
        Dim restrictions() As Object = _
                         {Nothing, Nothing, _
                         "Symbols", Nothing}

        colDelFields = New StringCollection

        Dim tblColumns As DataTable = DBSystemLists.Connection.GetSchema("Columns", Array.ConvertAll(restrictions, Function(o) CStr(o)))

        For Each oRow In tblColumns.Rows
            sColumn = CStr(oRow("COLUMN_NAME"))

            ' LIST_2100 is never collected. Names are compared without regard to case.
            If String.Compare(sColumn, "LIST_2100", True) <> 0 Then
                ' "LIST_U7" gives "-7" and is collected. "LIST_Ux" makes Int32.Parse throw, and
                ' since nothing here catches it, the exception leaves this function.
                If String.Compare(sColumn, 0, "LIST_U", 0, 6, True) = 0 Then
                    'User list column
                    sNumber = sColumn.Substring(6)
                    Int32.Parse(sNumber) 'Throws exception if not a number
                    sNumber = "-" & sNumber
                ElseIf String.Compare(sColumn, 0, "LIST_", 0, 5, True) = 0 Then
                    ' Any other name that starts with "LIST_" and has a suffix, such as "LIST_42",
                    ' is collected. Plain "LIST_" gives an empty suffix and is skipped.
                    sNumber = sColumn.Substring(5)
                Else
                    sNumber = String.Empty
                End If

                ' Only the length of sNumber decides whether the column is collected.
                If sNumber.Length <> 0 Then
                    colDelFields.Add(sColumn)
                End If
            End If

        Next

        tblColumns.Dispose()

        Return 0 < colDelFields.Count

    End Function

    Private Sub RemoveFields(ByVal colDelFields As StringCollection)
        Dim sSQL As String
        Dim sColumn As String
        ' The global error state is saved first, so that an absorbed table-lock error can be
        ' cleared without hiding an error that existed before.
        Dim bError As Boolean = ErrorOccurred()

        Try

            ' The stock database is released before the schema change and acquired again in the
            ' outer Finally, even if a drop or the compaction fails.
            modDataGlobal.ReleaseDatabase(modDataGlobal.GlobalCountry, EldeLin.enuSymbolType.enuSymbolTypeStock, False, True, False)
            Try
                For Each sColumn In colDelFields
                    sSQL = "ALTER TABLE [Symbols] DROP " & SQLFixup(sColumn)
                    DBSystemLists.ExecuteNonQuery(sSQL)
                Next

                'Compact SystemLists database to compact storage
                'maxlist.mdb is smaller than old file after
                'this operation
                ReleaseDatabaseObjects()
                Try
                    goDBCD.CompactDatabase(modDataGlobal.GlobalCountry, EldeLin.enuSymbolType.enuSymbolTypeStock)
                Finally
                    OpenDatabaseObjects()
                End Try
            Finally
                modDataGlobal.AcquireDatabase(modDataGlobal.GlobalCountry, EldeLin.enuSymbolType.enuSymbolTypeStock, False, True, False)
            End Try

        Catch ex As OleDbException
            ' An OleDb failure with no error details, or with a native error other than a locked
            ' table, is wrapped and rethrown. A locked-table error is absorbed here.
            If ex.Errors.Count = 0 OrElse ex.Errors(0).NativeError <> Me.TABLE_LOCKED_ERROR Then
                Throw New Exception("AddRemoveFields failed. OleDb Error Code=" & ex.ErrorCode, ex)
            End If
            If ex.Errors.Count > 0 AndAlso ex.Errors(0).NativeError = Me.TOO_MANY_FIELDS_ERROR Then
                LogError(ex, _
                    Err.Number, _
                    Err.Description & vbCrLf & "You may have reached the maximum number of custom lists you can create." & vbCrLf & "Pease delete some custom lists, in order to get rid of the error.", _
                    True)
            End If
            ' The error state is reset only when none was set on entry.
            If Not bError Then ResetError()
        End Try

    End Sub

    Private Sub LoadProfileStaticLists()

        'Create profile custom lists table or if already exists verify all
        'required fields are present
        If Not AddProfileListsTable() Then
            Return
        End If

        ' The My Symbols folder is emptied before reloading so that stale lists do not remain.
        ClearMySymbolsFolder()

        ' The LanraFen control is told to reload only when lists were loaded and the control
        ' exists.
        If LoadMySymbolsLists(GetMySymbolsFolder(Folders)) AndAlso Not gctlLanraFen Is Nothing Then
            gctlLanraFen.ReloadMySymbols()
        End If

    End Sub

    'Cleanup profile lists table
    Private Function CleanupProfileLists() As Boolean
        Dim bDel As Boolean

        ' Without a user database there is no profile list data to clean, so False is returned.
        If msUserDatabase.Length = 0 Then
            Return False
        End If

        ' An empty recordset returns False before MoveFirst, which would fail with no rows.
        If mrsProfileLists.BOF And mrsProfileLists.EOF Then _
            Return False

        With mrsProfileLists

            'Check lists in profile for same name or ID.
            'Delete or rename row if match found
            .MoveFirst()
            Do While Not .EOF
                ' A row is deleted when it is not analyzed or its ListId no longer matches any
                ' list in Folders. Rows are only deleted, never renamed.
                If Not CBool(.Fields("IsAnalyzed").Value) OrElse _
                    FindListByID(Folders, CStr(.Fields("ListId").Value)) Is Nothing Then
                    .Delete()
                    bDel = True
                End If
                .MoveNext()
            Loop

        End With

        ' True means at least one row was deleted.
        Return bDel

    End Function

#End Region

End Class
