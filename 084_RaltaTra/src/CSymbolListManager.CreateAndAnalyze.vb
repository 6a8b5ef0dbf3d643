' Builds the fixed folder and list structure for the symbol list manager, adds user static lists,
' tags database symbols as members of static lists, reads those members back, and runs list
' analysis. Static-list membership is stored as "|id|" markers appended to the StaticLists column
' of the FocusList table. Writing a marker is done by CopySymbolsToStaticList, and reading members
' back is done by GetStaticListSymbols and GetSymbolsDAO. Analysis flows from AnalyzeAllLists
' through both AnalyzeList overloads into Compile, Evaluate, SetListLastCalculated and
' UpdateOmniScript, and UpdateAllAnalyzedList refreshes the combined result. Shared state includes
' goProfile, goGlobals.gdbProfile, mnLastMySymbolsId and moSymbolListFolders. Each Try catches
' only exceptions that FilterNativeException accepts and logs them, after which a function returns
' its type's default value (Nothing or False).
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

Imports EldeLin
Imports EldeLin.OSException
Imports EldeLin.AppException
Imports EldeLin.OFDObjects
Imports EldeLin.Extensions
Imports OSUtility
Imports DAO

Imports SILUtil = OSUtility.modUtility

Partial Public Class CSymbolListManager

    ''' <summary>
    ''' Builds the hidden, locked My Symbols folder holding one static list, with folder ID, list ID
    ''' and lookup ID all "0". AddMySymbolsList later finds this folder by ID "0", and
    ''' GetStaticListSymbols gives list "0" special handling, so these IDs must not change.
    ''' </summary>
    Public Shared Function CreateMySymbolsFolderAndList() As CSymbolListFolder
        Dim oFolder As CSymbolListFolder
        Dim ExceptionMessage As String = String.Empty

        Try

            Dim oList As New CSymbolList(MYSYMBOLS_LIST_NAME, "0")
            oList.ListID = "0"
            oList.SetDefaultProperties(EldeLin.ILanraFenList.enuListType.enuStaticSymbolList)
            oList.IsAlwaysAnalyzed = True
            oList.IsDeletable = False
            oList.IsEditable = False
            oList.FolderLookupID = "0"
            ' Uses an empty Profile when no profile is loaded, which GetStaticListSymbols treats
            ' as "current profile".
            oList.Profile = If(goProfile Is Nothing, String.Empty, goProfile.Name)

            oFolder = New CSymbolListFolder(MYSYMBOLS_FOLDER_NAME)
            oFolder.FolderID = "0"
            oFolder.IsDeletable = False
            oFolder.IsEditable = False
            oFolder.IsViewable = False
            oFolder.Lists.AddList(oList)
            Return oFolder
        Catch oEx As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, ExceptionMessage)
            ' Only exceptions accepted by the filter get here, and the text the filter left in
            ' ExceptionMessage is appended to the log. Execution then falls through to End
            ' Function, so the caller receives Nothing.
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ExceptionMessage, False)
        End Try

    End Function

    ''' <summary>
    ''' Builds the hidden, locked summary folder with ID "2" and fills it with the query-based lists
    ''' from CreateSummaryLists, whose FolderLookupID values point back to "2".
    ''' </summary>
    Public Shared Function CreateSummaryFolderAndLists() As CSymbolListFolder
        Dim oFolder As CSymbolListFolder
        Dim ExceptionMessage As String = String.Empty

        Try
            oFolder = New CSymbolListFolder("Summary Lists")
            With oFolder
                .FolderID = "2"
                .IsDeletable = False
                .IsEditable = False
                .IsViewable = False

                Dim aoLists As List(Of CSymbolList) = CreateSummaryLists()
                For Each oList As CSymbolList In aoLists
                    .Lists.AddList(oList)
                Next
            End With
            Return oFolder
        Catch oEx As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, ExceptionMessage)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ExceptionMessage, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns three system lists with IDs "2", "3" and "276" in that order. Each list is
    ''' query-based, always analyzed and locked, and its SQLText holds only a WHERE-clause
    ''' condition, which callers wrap in a full statement.
    ''' </summary>
    Public Shared Function CreateSummaryLists() As List(Of CSymbolList)
        Dim ExceptionMessage As String = String.Empty
        Try
            Dim aoLists As New List(Of CSymbolList)
            Dim oList As New CSymbolList("Current Positions", "2")
            oList.ListID = "2"
            oList.SetDefaultProperties(EldeLin.ILanraFenList.enuListType.enuSystemList)
            oList.SQLText = "Stocks.Pos <> 0"
            oList.IsAlwaysAnalyzed = True
            oList.IsDeletable = False
            oList.IsEditable = False
            oList.IsQueryBased = True
            oList.FolderLookupID = "2"
            oList.Profile = If(goProfile Is Nothing, String.Empty, goProfile.Name)
            aoLists.Add(oList)

            oList = New CSymbolList("New Signals", "3")
            oList.ListID = "3"
            oList.SetDefaultProperties(EldeLin.ILanraFenList.enuListType.enuSystemList)
            ' The range is inclusive at both ends, so SIG values of -4 and -1 qualify, while 0 and
            ' -5 do not.
            oList.SQLText = "{p}SIG >= -4 AND {p}SIG <= -1"
            oList.IsAlwaysAnalyzed = True
            oList.IsDeletable = False
            oList.IsEditable = False
            oList.IsQueryBased = True
            oList.FolderLookupID = "2"
            oList.Profile = If(goProfile Is Nothing, String.Empty, goProfile.Name)
            aoLists.Add(oList)

            oList = New CSymbolList("Flagged Symbols", "276")
            oList.ListID = "276"
            oList.SetDefaultProperties(EldeLin.ILanraFenList.enuListType.enuSystemList)
            oList.SQLText = "GOODOPPORTUNITY <> 0"
            oList.IsAlwaysAnalyzed = True
            oList.IsDeletable = False
            oList.IsEditable = False
            oList.IsQueryBased = True
            oList.FolderLookupID = "2"
            oList.Profile = If(goProfile Is Nothing, String.Empty, goProfile.Name)
            aoLists.Add(oList)

            Return aoLists
        Catch oEx As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, ExceptionMessage)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ExceptionMessage, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns the existing list when one with this name is already known, so calling this twice
    ''' with the same name yields one list rather than a duplicate. Otherwise it creates a deletable
    ''' static list under the My Symbols folder.
    ''' </summary>
    Public Function AddMySymbolsList(sListName As String) As CSymbolList
        Dim ExceptionMessage As String = String.Empty
        Try
            Dim oList = FindListByName(sListName)
            If Not (oList Is Nothing) Then
                Return oList
            End If
            Dim oNewList As New CSymbolList(sListName, "0")
            ' Decrements the counter before using it, so each new list gets an ID no earlier call
            ' produced. For example, a counter at -3 gives the new list ID "-4".
            mnLastMySymbolsId -= 1
            oNewList.ListID = mnLastMySymbolsId.ToString()
            ' Unlike the built-in list "0", which uses FolderLookupID "0", a user list's
            ' FolderLookupID is its own ID.
            oNewList.FolderLookupID = oNewList.ListID
            oNewList.SetDefaultProperties(EldeLin.ILanraFenList.enuListType.enuStaticSymbolList)
            oNewList.IsDeletable = True
            oNewList.IsAlwaysAnalyzed = True
            oNewList.IsEditable = False
            ' Relies on CreateMySymbolsFolderAndList's folder with ID "0" already being present in
            ' the folder set.
            FindFolderByID(Nothing, "0").Lists.AddList(oNewList)
            Return oNewList
        Catch oEx As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, ExceptionMessage)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ExceptionMessage, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty, hidden, locked folder identified by the MYGROUPS constants. Lists are
    ''' added to it elsewhere.
    ''' </summary>
    Public Function CreateMyCustomGroupsFolder() As CSymbolListFolder
        Dim oFolder As CSymbolListFolder
        Dim ExceptionMessage As String = String.Empty

        Try
            oFolder = New CSymbolListFolder(MYGROUPS_FOLDER_NAME)
            oFolder.FolderID = MYGROUPS_FOLDER_ID
            oFolder.IsDeletable = False
            oFolder.IsEditable = False
            oFolder.IsViewable = False
            Return oFolder
        Catch oEx As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, ExceptionMessage)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ExceptionMessage, False)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as the custom groups folder: an empty, hidden, locked folder keyed
    ''' by its own name and ID constants.
    ''' </summary>
    Public Function CreateOmniVestFolder() As CSymbolListFolder
        Dim oFolder As CSymbolListFolder
        Dim ExceptionMessage As String = String.Empty

        Try
            oFolder = New CSymbolListFolder(OMNIVEST_FOLDER_NAME)
            oFolder.FolderID = OMNIVEST_FOLDER_ID
            oFolder.IsDeletable = False
            oFolder.IsEditable = False
            oFolder.IsViewable = False
            Return oFolder
        Catch oEx As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, ExceptionMessage)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ExceptionMessage, False)
        End Try
    End Function

#If OSVendorOstk <> "Y" Then

    ''' <summary>
    ''' Tags every FocusList row that matches the source list's condition with the destination
    ''' marker, and skips rows that already carry it, so repeating the call appends nothing twice.
    ''' For example, with destination ID "-4", StaticLists "|0|" becomes "|0||-4|". Returns False
    ''' when there is no profile database or FocusList table.
    ''' </summary>
    Public Function CopySymbolsToStaticList(oSourceList As CSymbolList, oDestList As CSymbolList) As Boolean
        Dim ExceptionMessage As String = String.Empty
        Try
            Dim sSQL As String
            Dim atSymbolMembers() As TypeSymbol
            Dim nNumSymbolMembers As Int32
            Dim oGroup As CCustomGroup = Nothing

            ' A destination that is a custom group also gets its in-memory member set updated,
            ' with the group looked up by the list's ID.
            If oDestList.IsCustomGroup Then
                oGroup = goGroupsManager.Groups.Item(oDestList.ListID)
            End If

            ' These guards run after the group lookup, so a missing table returns False before
            ' either the group or the database is touched.
            If goGlobals.gdbProfile Is Nothing Then Return False
            If Not DAOTableExists(goGlobals.gdbProfile, "FocusList") Then
                Return False
            End If

            If oGroup IsNot Nothing Then
                'populate group's member symbols (in memory)
                sSQL = oSourceList.SQLText & " AND " & "NOT ([FocusList].[StaticLists] LIKE '*|" & oDestList.ListID & "|*')"
                ' Runs before the UPDATE so that its not-yet-tagged condition still matches the
                ' rows the UPDATE is about to tag. The asterisks are DAO/Jet LIKE wildcards.
                ' GetSymbolsDAO adds its own Status='A' check to this query.
                GetSymbolsDAO(goGlobals.gdbProfile, enuSymbolType.enuSymbolTypeStock, sSQL, atSymbolMembers, nNumSymbolMembers)
                For Each oMember In atSymbolMembers
                    oGroup.AddSymbol(New CNSSymbol(oMember.sSymbol, oMember.sCountry, oMember.sExchange, enuSymbolType.enuSymbolTypeStock))
                Next
            End If

            'now update database
            sSQL = "UPDATE [FocusList] INNER JOIN [Symbols] ON [FocusList].[Symbol] = [Symbols].[Symbol] " & _
                   "SET [FocusList].[StaticLists] = [FocusList].[StaticLists] & '|" & oDestList.ListID & "|' " & _
                   "WHERE (" & oSourceList.SQLText & ") AND NOT ([FocusList].[StaticLists] LIKE '*|" & oDestList.ListID & "|*')"
            ' The source condition is wrapped in parentheses, so an OR inside it cannot bypass the
            ' marker check that follows it.
            goGlobals.gdbProfile.Execute(sSQL)

            Return True
        Catch oEx As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, ExceptionMessage)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ExceptionMessage, False)
        End Try
    End Function
#End If

#If OSVendorOstk <> "Y" Then

    ''' <summary>
    ''' Fills atSymbols with a list's members and returns True only when at least one is found. For
    ''' a list from another profile, it opens that profile's .otp file and takes the condition from
    ''' there. Otherwise it uses the current profile database and the list's own SQLText.
    ''' </summary>
    Friend Function GetStaticListSymbols(oList As CSymbolList, bTopMembersOnly As Boolean, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Int32) As Boolean
        ' The outputs are reset first, so every early False return leaves an empty array and a
        ' zero count.
        nNumSymbols = 0
        atSymbols = New TypeSymbol() {}

        Dim oProfileDB As DAO.Database
        Dim oProfileList As CSymbolList
        Dim bIsOtherProfile As Boolean
        Dim sSQL As String

        ' The profile name comparison ignores case, so a list whose Profile differs from the
        ' current name only in letter case is read from the current database.
        If oList.Profile <> String.Empty AndAlso String.Compare(goProfile.Name, oList.Profile, True) <> 0 Then
            Dim zProfilePath As String = UserAppPath & "\Profiles\" & oList.Profile & ".otp"
            If Not IO.File.Exists(zProfilePath) Then
                Return False
            End If
            oProfileDB = goDBEngine().OpenDatabase(zProfilePath)
            ' My Symbols membership exists only as markers, so its condition is the marker match.
            ' For example, StaticLists "|0||-4|" matches.
            If oList.ListID = "0" Then
                'Search for symbols in static lists only
                sSQL = "[StaticLists] Like '" & "*|0|*" & "'"
            Else
                ' Reads the list's own row from the other profile's list table, so the condition
                ' used is the one stored in that profile and not the in-memory one.
                sSQL = String.Format("SELECT * FROM {0} WHERE [ListId]={1}", msSQLSymbolListTable, oList.ListID)
                Dim oListRS As DAO.Recordset = oProfileDB.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenSnapshot, RecordsetOptionEnum.dbReadOnly)
                With oListRS
                    Try
                        ' The Finally block still closes the snapshot recordset when this early
                        ' Return runs.
                        If .EOF Then Return False

                        oProfileList = New CSymbolList(CStr(.Fields.Item("ListName").Value))
                        SetListData(oProfileList, oListRS, True)
                        sSQL = oProfileList.SQLText
                    Finally
                        .Close()
                    End Try
                End With
            End If
            bIsOtherProfile = True
        Else
            oProfileDB = goGlobals.gdbProfile
            ' For the current profile, the list must be known both by name and by ID before its
            ' condition is trusted.
            If FindListByName(oList.ListName) Is Nothing OrElse FindListByID(Folders, oList.ListID) Is Nothing Then
                Return False
            End If
            sSQL = oList.SQLText
        End If

        ' Returns False for an empty condition instead of building a statement that ends in "WHERE
        ' ".
        If oProfileDB Is Nothing OrElse sSQL = String.Empty Then Return False
        ' Reads only FocusList, so the condition must refer to columns that are reachable from
        ' that table.
        sSQL = "SELECT [Symbol],[Country],[ExchangeName],[Type] FROM [FocusList] WHERE " & sSQL


        Dim oRS As DAO.Recordset = oProfileDB.OpenRecordset(sSQL)

        Try
            If Not oRS.EOF Then
                While Not oRS.EOF
                    ' Grows the array by 101 slots whenever it is full. For example, the first row
                    ' turns length 0 into length 101.
                    If nNumSymbols >= atSymbols.Length Then ReDim Preserve atSymbols(nNumSymbols + 100)
                    atSymbols(nNumSymbols).sSymbol = oRS.Fields.Item("Symbol").Value
                    atSymbols(nNumSymbols).sCountry = oRS.Fields.Item("Country").Value
                    atSymbols(nNumSymbols).sExchange = oRS.Fields.Item("ExchangeName").Value
                    atSymbols(nNumSymbols).nType = oRS.Fields.Item("Type").Value
                    nNumSymbols += 1
                    oRS.MoveNext()
                End While
            End If
        Finally
            oRS.Close()
        End Try
        ' Trims the array to the real count, so 3 rows in a 101-slot array leave 3 elements. With
        ' no rows the array is already empty, so this step is skipped.
        If atSymbols.Length <> nNumSymbols Then ReDim Preserve atSymbols(nNumSymbols - 1)


        ' Closes only a database this method opened itself. The shared current-profile database
        ' stays open.
        If bIsOtherProfile Then
            oProfileDB.Close()
        End If

        Return nNumSymbols > 0
    End Function

#End If

    ''' <summary>
    ''' Reads active symbols (Status 'A') that match the caller's condition, which is wrapped in
    ''' parentheses. For stocks, it left-joins ScanSymbols so that symbols without classification
    ''' rows are still returned.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub GetSymbolsDAO(oDBDAO As DAO.Database, nType As EldeLin.enuSymbolType, sFilter As String, ByRef atSymbols() As TypeSymbol, ByRef nNumSymbols As Int32)
        Dim sErrDesc As String = String.Empty

        Try
            Dim sSQL As String
            Dim oRS As DAO.Recordset

            nNumSymbols = 0
            ' Starts with an empty array, so an exception before any row is read leaves callers a
            ' valid empty result.
            atSymbols = New TypeSymbol(-1) {}

            ' Only stocks carry the sector, group and subgroup columns, and the filled fields
            ' below depend on this same check.
            If nType = enuSymbolType.enuSymbolTypeStock Then
                sSQL = "SELECT Symbols.Symbol, Symbols.Country, Symbols.Type, Symbols.Exchange, MGSECT, MG_IG2, MG_IG3, ZGSector, ZGGroup, ZGSubGroup " & _
                       " FROM [Symbols] LEFT JOIN [ScanSymbols] ss ON Symbols.Symbol=ss.Symbol AND Symbols.Country=ss.Country AND Symbols.Type=ss.SymbolType " & _
                       "WHERE (" & sFilter & ") AND (Status='A')"
            Else
                sSQL = "SELECT Symbol, Country, Type, Exchange FROM [Symbols] WHERE (" & sFilter & ") AND (Status='A')"
            End If

            oRS = oDBDAO.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenForwardOnly, RecordsetOptionEnum.dbReadOnly)
            Try
                ' Pre-sizes the array from RecordCount. The growth step below still handles a
                ' count lower than the real number of rows, and a count of 0 gives ReDim(-1),
                ' which is an empty array.
                ReDim atSymbols(oRS.RecordCount - 1)

                While Not oRS.EOF
                    ' Grows the array by 2049 slots at a time when pre-sizing falls short.
                    If nNumSymbols >= atSymbols.Length Then ReDim Preserve atSymbols(nNumSymbols + 2048)
                    atSymbols(nNumSymbols).sSymbol = oRS.Fields.Item("Symbol").Value
                    atSymbols(nNumSymbols).sCountry = oRS.Fields.Item("Country").Value
                    atSymbols(nNumSymbols).nType = oRS.Fields.Item("Type").Value
                    atSymbols(nNumSymbols).sExchange = ScreenForNull(oRS.Fields.Item("Exchange").Value, "")
                    atSymbols(nNumSymbols).sName = ""

                    If nType = enuSymbolType.enuSymbolTypeStock Then
                        ' Picks one of two classification schemes and prefixes non-empty codes
                        ' with "ZG" or "MG", so codes from the two schemes never collide. For
                        ' example, sector "12" becomes "ZG12" or "MG12", while an empty sector
                        ' stays empty.
                        If goGlobals.ZacksGroupData Then
                            atSymbols(nNumSymbols).sSector = ScreenForNull(oRS.Fields.Item("ZGSector").Value, "")
                            If atSymbols(nNumSymbols).sSector.Length > 0 Then atSymbols(nNumSymbols).sSector = "ZG" & atSymbols(nNumSymbols).sSector
                            atSymbols(nNumSymbols).sGroup = ScreenForNull(oRS.Fields.Item("ZGGroup").Value, "")
                            If atSymbols(nNumSymbols).sGroup.Length > 0 Then atSymbols(nNumSymbols).sGroup = "ZG" & atSymbols(nNumSymbols).sGroup
                            atSymbols(nNumSymbols).sSubGroup = ScreenForNull(oRS.Fields.Item("ZGSubgroup").Value, "")
                            If atSymbols(nNumSymbols).sSubGroup.Length > 0 Then atSymbols(nNumSymbols).sSubGroup = "ZG" & atSymbols(nNumSymbols).sSubGroup
                        Else
                            atSymbols(nNumSymbols).sSector = ScreenForNull(oRS.Fields.Item("MGSECT").Value, "")
                            If atSymbols(nNumSymbols).sSector.Length > 0 Then atSymbols(nNumSymbols).sSector = "MG" & atSymbols(nNumSymbols).sSector
                            atSymbols(nNumSymbols).sGroup = ScreenForNull(oRS.Fields.Item("MG_IG2").Value, "")
                            If atSymbols(nNumSymbols).sGroup.Length > 0 Then atSymbols(nNumSymbols).sGroup = "MG" & atSymbols(nNumSymbols).sGroup
                            atSymbols(nNumSymbols).sSubGroup = ScreenForNull(oRS.Fields.Item("MG_IG3").Value, "")
                            If atSymbols(nNumSymbols).sSubGroup.Length > 0 Then atSymbols(nNumSymbols).sSubGroup = "MG" & atSymbols(nNumSymbols).sSubGroup
                        End If
                    End If
                    nNumSymbols += 1
                    oRS.MoveNext()
                End While
            Finally
                oRS.Close()
            End Try

            ' Trims any unused slots left by growth or by an over-reported RecordCount.
            If atSymbols.Length <> nNumSymbols Then ReDim Preserve atSymbols(nNumSymbols - 1)
        Catch oEx As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErrDesc)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrDesc, False)
        End Try
    End Sub

    ''' <summary>
    ''' Analyzes every list that passes the filters, then refreshes the all-analyzed list. With a
    ''' progress form, it first counts the qualifying lists and returns False if there are none.
    ''' Without a form, it returns True. In builds where OSVendorOstk is "Y", only the refresh and
    ''' the return True remain.
    ''' </summary>
    Friend Function AnalyzeAllLists(bMarkedAnalyzeOnly As Boolean, bCustomOnly As Boolean, progressForm As frmBatchDownload) As Boolean

#If OSVendorOstk <> "Y" Then

        Dim oList As CSymbolList
        Dim oFolder As CSymbolListFolder
        Dim nNumLists As Int32
        Dim nProgressTotal As Single
        Dim nIncrement As Single

        If progressForm IsNot Nothing Then
            For Each oFolder In moSymbolListFolders
                For Each oList In oFolder.Lists
                    ' The empty branches are the skip cases. The counting loop must use the same
                    ' conditions as the analysis loop below, or the progress total will drift.
                    If bMarkedAnalyzeOnly AndAlso Not oList.IsAnalyzed Then
                    ElseIf bCustomOnly AndAlso oList.ListType <> EldeLin.ILanraFenList.enuListType.enuCustomList Then
                    Else
                        nNumLists += 1
                    End If
                Next
            Next

            ' Returning here skips UpdateAllAnalyzedList.
            If nNumLists = 0 Then Return False

            nProgressTotal = progressForm.ProgressOverall
            ' Spreads the remaining share of 100 evenly across the lists. For example, a starting
            ' value of 40 with 4 lists gives steps of 15: 55, 70, 85, 100.
            nIncrement = (100 - progressForm.ProgressOverall) / nNumLists
        End If

        For Each oFolder In moSymbolListFolders
            For Each oList In oFolder.Lists
                If bMarkedAnalyzeOnly AndAlso Not oList.IsAnalyzed Then
                ElseIf bCustomOnly AndAlso oList.ListType <> EldeLin.ILanraFenList.enuListType.enuCustomList Then
                Else
                    SetStatusMessage(progressForm, TL("Calculating %1 list...", oList.ListName))
                    ' Forces compilation and evaluation of every selected list without per-list
                    ' progress. The error text and result are discarded, so one failing list does
                    ' not stop the loop.
                    AnalyzeList(oList, True, True, False, "")
                    If progressForm IsNot Nothing Then
                        nProgressTotal += nIncrement
                        ' CInt rounds to the nearest whole number, with ties to even, so
                        ' fractional steps can make the bar advance unevenly.
                        SetProgressOverall(progressForm, CInt(nProgressTotal))
                    End If
                End If
            Next
        Next
#End If
        ' Runs once after the loop, in addition to any refreshes that AnalyzeList already
        ' triggered for analyzed lists.
        UpdateAllAnalyzedList()
        Return True
    End Function

    ''' <summary>
    ''' Short overload that passes -1 as the rule index and throws away both rule-failure flags.
    ''' </summary>
    Public Function AnalyzeList(oSymbolList As CSymbolList, bForce As Boolean, bCompile As Boolean, bShowProgress As Boolean, ByRef sErrors As String) As Boolean
        Dim ExceptionMessage As String = String.Empty
        Try
            Return AnalyzeList(oSymbolList, bForce, bCompile, sErrors, -1, bShowProgress, False, False)
        Catch oEx As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, ExceptionMessage)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ExceptionMessage, False)
        End Try
    End Function

    ''' <summary>
    ''' Compiles and evaluates one list, or returns True early when server scans are on or the list
    ''' is already current. The returned value is the compile result, so a compile that returns
    ''' False without error text still lets evaluation run, and False is returned afterward.
    ''' </summary>
    Public Function AnalyzeList(oSymbolList As CSymbolList, bForce As Boolean, bCompile As Boolean, ByRef sErrors As String, nCurrentRuleIndex As Int32, bShowProgress As Boolean, ByRef bCurrentRuleFailed As Boolean, ByRef bSortRuleFailed As Boolean) As Boolean
        Dim ExceptionMessage As String = String.Empty
        Try
            If gbServerScans Then Return True

            Dim bResult As Boolean
            ' Both the up-to-date check and the timestamp below use this data date for the global
            ' country's stocks.
            Dim dtLastUpdated As Date = goDBCD.LastUpdatedDate(GlobalCountry(), enuSymbolType.enuSymbolTypeStock)

            ' Unless forced, the list is skipped when its LastCalculated is not earlier than the
            ' latest data update.
            If Not bForce AndAlso CompareDates(oSymbolList.LastCalculated, dtLastUpdated) >= 0 Then Return True

            If bCompile Then
                bResult = oSymbolList.Compile(sErrors, nCurrentRuleIndex, bCurrentRuleFailed, bSortRuleFailed)
            Else
                bResult = True
            End If

            ' Any text in sErrors stops the work here, including text the caller passed in, so
            ' callers must pass an empty string.
            If sErrors <> String.Empty Then Return False

            ' List "1" is compiled when asked but is never evaluated, stamped or scripted here.
            If oSymbolList.ListID <> "1" Then
                oSymbolList.Evaluate(bShowProgress)
                ' Stamps the list with the data date rather than the current time, so a later
                ' non-forced call skips it until the data is updated again.
                SetListLastCalculated(oSymbolList, dtLastUpdated)
                UpdateOmniScript(oSymbolList, True)
                If oSymbolList.IsAnalyzed Then
                    UpdateAllAnalyzedList()
                End If
            End If

            Return bResult
        Catch oEx As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, ExceptionMessage)
            LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ExceptionMessage, False)
        End Try
    End Function

End Class
