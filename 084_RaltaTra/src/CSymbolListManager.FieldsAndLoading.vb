' Builds and maintains the folder-and-list tree that the class keeps in Folders, and provides the
' database and lookup helpers behind it. LoadAllLists fills a new folder collection from the
' database, adds the My Symbols, OmniVest and custom group folders near the front, and then
' publishes the collection. SetListData turns one DAO recordset row into a CSymbolList, including
' the SQL filter that later selects its symbols. Other helpers update counts of lists already in
' Folders, check the Symbols table's columns, interpolate fundamental field data points, and
' choose the database and the next free ID for each list type. Each public method catches
' exceptions accepted by FilterNativeException, logs them with the native exception text, and then
' falls through to its default result.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports dao
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.ComponentModel
Imports EldeLin.modOTError
Imports EldeLin.modPerformanceOptimizer
Imports EldeLin.CSymbol_0
Imports EldeLin.CScan_0
Imports EldeLin.CScanValue_0
Imports EldeLin.modFundamentalsMain
Imports OSUtility
Imports OSUtility.modDatabaseFunctions
Imports OSUtility.modUtilityMain
Imports OSUtility.modDBUtils
Imports OSUtility.modFileIO
Imports OSUtility.modFormat
Imports OSUtility.modUtilsMath


Partial Public Class CSymbolListManager

    ''' <summary>
    ''' Returns True on the first folder whose FolderName equals sFolderName exactly, using the
    ''' default string comparison. A Nothing collection means the class's own Folders. An empty
    ''' collection gives False, and so does a logged exception, because the function then ends
    ''' without a Return.
    ''' </summary>
    Public Function FolderNameExists(ByVal colFolders As CSymbolListFolderCollection, ByVal sFolderName As String) As Boolean

        Dim sNativeException As String = ""

        Try

            'Folders are case sensitive...
            If (colFolders Is Nothing) Then colFolders = Folders

            For Each oFolder As CSymbolListFolder In colFolders
                If oFolder.FolderName = sFolderName Then
                    Return True
                End If
            Next

            Return False

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' Looks up a fundamental field by its abbreviation among the fields returned by
    ''' goFundamentalScans.GetFields and hands its point array back through adDataPoints. The first
    ''' match wins. The caller receives the array reference held by that field, not a copy of the
    ''' values. When nothing matches, adDataPoints is left as it was and the result is False.
    ''' </summary>
    Public Function GetFieldDataPoints(ByRef adDataPoints() As Double, ByVal sFieldShortName As String) As Boolean

        Dim sNativeException As String = ""

        Try

            'Get the fundamental fields...
            Dim oFields() As TypeOmniField
            goFundamentalScans.GetFields(oFields)

            'Loop through fields looking for the matching abbreviation...
            For Each oField As TypeOmniField In oFields

                ' String.Compare with two arguments is case-sensitive, so an abbreviation that
                ' differs only in letter case does not match.
                If (String.Compare(oField.sAbbreviation, sFieldShortName) = 0) Then

                    'Set data points...
                    adDataPoints = oField.adPointValues
                    Return True

                End If

            Next

            'If we get this far, there was no field found, and we return FALSE...
            Return False

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' Reads a value from a point table indexed 0 to 100 at a possibly fractional position, rounded
    ''' to 3 decimals. Positions outside 0 to 100 are clamped first. A fractional position reads
    ''' both neighbouring entries, so the array must hold an index of Fix(value)+1. For example,
    ''' 12.25 with points(12)=2.0 and points(13)=4.0 gives 2.0 + 2.0 * 0.25 = 2.5. A logged
    ''' exception returns 0.
    ''' </summary>
    Public Function GetDataPointValue(ByVal adDataPoints() As Double, ByVal decValue As Decimal) As Double

        Dim sNativeException As String = ""

        Try

            If (decValue < 0) Then
                decValue = 0
            ElseIf (decValue > 100) Then
                decValue = 100
            End If

            ' After clamping, Fix truncates toward zero, so the integer index is always between 0
            ' and 100.
            Dim nMinIndex As Integer = CInt(Fix(decValue))
            Dim decRemainder As Decimal = decValue - Fix(decValue)

            'If there's a remainder, interpolate between the two adjacent values...
            If (decRemainder > 0) Then

                Dim nVal As Double = adDataPoints(nMinIndex)
                Dim nHigher As Double = adDataPoints(nMinIndex + 1)

                ' The step toward the higher index is the absolute gap between the two entries,
                ' scaled by the fractional part.
                nVal = nVal + Math.Abs(nHigher - nVal) * CDbl(decRemainder)
                Return Math.Round(nVal, 3)

            Else

                ' Whole positions, including exactly 100, read a single entry and never touch the
                ' next index.
                Return Math.Round(adDataPoints(nMinIndex), 3)

            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' True when the Symbols table already has a column named after the list's ListShortName.
    ''' Otherwise the answer comes from the parameterless overload, that is, whether the table still
    ''' has room for another column. Exceptions are logged and the function returns False.
    ''' </summary>
    Public Function IsDBFieldAvailable(ByVal oList As CSymbolList) As Boolean

        Dim sNativeException As String = ""

        Try

            'Check to see if the field exists...
            If (DBSystemLists.FieldExists("Symbols", oList.ListShortName) = True) Then Return True
            Return IsDBFieldAvailable()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)

        End Try

        Return False

    End Function

    ''' <summary>
    ''' Compares the Symbols table's column count with MAX_ACCESS_FIELDS. A count of -1 from
    ''' GetFieldCount is rejected, as is any count at or above the limit. A logged exception also
    ''' gives False.
    ''' </summary>
    Public Function IsDBFieldAvailable() As Boolean

        Dim sNativeException As String = ""

        Try

            'Check # of fields...  (MSAccess limit is 255)
            Dim nFields As Integer = DBSystemLists.GetFieldCount("Symbols")
            Return nFields > -1 AndAlso nFields < MAX_ACCESS_FIELDS

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' Reports whether a column named sField exists in the Symbols table of the system lists
    ''' database.
    ''' </summary>
    Public Function FieldExists(ByVal sField As String) As Boolean

        Dim sNativeException As String = ""

        Try

            'Check to see if the field exists...
            Return DBSystemLists.FieldExists("Symbols", sField)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' Empties the stored symbol membership of a scan-based list by deleting its ScanSymbols rows.
    ''' These are the rows that a non-query list's SQLText, built in SetListData, selects from.
    ''' Other lists are left untouched.
    ''' </summary>
    Public Sub ResetList(ByVal oList As CSymbolList)

        Dim sNativeException As String = ""

        Try

            If (oList.IsOmniScan = True) Then

                ' CLng converts the ListID string to a number before it is placed in the SQL text,
                ' so a non-numeric ID fails here, before the statement is built.
                Dim sSQL As String = "DELETE FROM [ScanSymbols] WHERE [ScanId]=" & CLng(oList.ListID)

                DAOSystemLists.Execute(sSQL)

            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the whole folder tree into a new collection, in this order: database lists and
    ''' folders, the My Symbols folder and its lists, the OmniVest folder, custom groups for
    ''' authorized users, and finally conversion of the start lists to objects. The conversion runs
    ''' last so that it sees every folder.
    ''' </summary>
    Public Function LoadAllLists() As Boolean

        Dim sNativeException As String = ""

        Try

            Dim oFolders As New CSymbolListFolderCollection

            ' The inner Try/Finally publishes oFolders to Folders even when a step throws or
            ' LoadLists fails. A failed load therefore still replaces the previous tree, with
            ' whatever was loaded before the failure.
            Try

                'Load the lists and folders from the database...
                If (LoadLists(oFolders) = False) Then Return False

                'Load the static list ("My Symbols") if there is one...
                If (LoadStaticList(oFolders) = True) Then LoadMySymbolsLists(oFolders.Item(0))

                'Load OmniVest accounts...
                LoadOmniVest(oFolders)

                'Load any custom groups...
                If (goSecurity.AuthorizedGroupTrader() = True) Then LoadCustomGroups(oFolders)

                'Convert lists to objects...
                ConvertStartListsToObjects(oFolders)

            Finally

                'Save folder/list...
                Me.Folders = oFolders

            End Try

            'Load any user timeframes...
            UpdateTimeframesCollection()

            'Done...
            Return True

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' Copies one recordset row into oSymbolList. The ID columns are converted with CStr and no
    ''' null screening. Text columns default to "", and date columns default to fixed fallback
    ''' dates. BasedOn keeps only the first character of its column, in upper case.
    ''' </summary>
    Private Sub SetListData(ByVal oSymbolList As CSymbolList, ByVal rsList As dao.Recordset, ByVal bIgnoreNewFields As Boolean)

        oSymbolList.ListID = CStr(rsList.Fields("ListID").Value)
        oSymbolList.FolderID = CStr(rsList.Fields("FolderID").Value)
        oSymbolList.FolderLookupID = CStr(rsList.Fields("FolderLookupID").Value)
        oSymbolList.ParentListID = CStr(rsList.Fields("ParentListID").Value)
        oSymbolList.Description = CStr(ScreenForNull(rsList.Fields("Description").Value, ""))
        oSymbolList.Script = CStr(ScreenForNull(rsList.Fields("Script").Value, ""))
        oSymbolList.Template = CStr(ScreenForNull(rsList.Fields("Template").Value, ""))
        oSymbolList.LastEdited = CDate(ScreenForNull(rsList.Fields("LastEdited").Value, #1/1/1990#))
        oSymbolList.IsAlwaysAnalyzed = CBool(rsList.Fields("IsAlwaysAnalyzed").Value)
        ' With a user database set, the per-profile analyzed flag is read through
        ' GetProfileListAnalyzed. Without one, IsAnalyzed just mirrors IsAlwaysAnalyzed.
        If (msUserDatabase.Length <> 0) Then
            oSymbolList.IsAnalyzed = GetProfileListAnalyzed(oSymbolList.ListID)
        Else
            oSymbolList.IsAnalyzed = oSymbolList.IsAlwaysAnalyzed
        End If
        oSymbolList.IsDeletable = CBool(rsList.Fields("IsDeletable").Value)
        oSymbolList.IsEditable = CBool(rsList.Fields("IsEditable").Value)
        oSymbolList.IsQueryBased = CBool(rsList.Fields("IsQueryBased").Value)
        oSymbolList.BasedOn = CStr(Char.ToUpper(CChar(rsList.Fields("BasedOn").Value)))
        oSymbolList.IsViewable = CBool(rsList.Fields("IsViewable").Value)
        oSymbolList.Count = CInt(rsList.Fields("TotalCount").Value)
        oSymbolList.Periodicity = CInt(rsList.Fields("Periodicity").Value)
        oSymbolList.Compression = CInt(rsList.Fields("Compression").Value)

        'Set the SQL text...
        If (oSymbolList.IsQueryBased = True) Then

            ' Query-based lists keep their stored SQL, minus any clause that restricts symbols to
            ' this list's rows in ScanSortValues. The removal is an exact text match, so the
            ' clause must appear with the same spacing and the same ListID.
            Dim sNewSQLText As String = CStr(ScreenForNull(rsList.Fields("SQLText").Value, ""))
            oSymbolList.SQLText = sNewSQLText.Replace("AND [Symbols].[Symbol] IN (SELECT [Symbol] FROM [ScanSortValues] WHERE [ListId]=" & oSymbolList.ListID & ")", "")

        Else

            ' Lists that are not query-based get a filter built from scratch. It selects the
            ' symbols stored for this list ID in ScanSymbols, the same rows that ResetList
            ' deletes.
            oSymbolList.SQLText = "([Symbols].[Symbol] IN (SELECT [Symbol] FROM [ScanSymbols] WHERE [ScanId]=" & oSymbolList.ListID & "))"

        End If

        'Set script-related fields...
        LoadOmniScript(CStr(ScreenForNull(rsList.Fields("Script").Value, "")), oSymbolList, True)

        ' When bIgnoreNewFields is True, the LastCalculated2 column is never read. A recordset
        ' without that column can still be loaded, and LastCalculated gets a fixed early date
        ' instead.
        If (bIgnoreNewFields = True) Then
            oSymbolList.LastCalculated = #1/1/1900#
        Else
            oSymbolList.LastCalculated = CDate(ScreenForNull(rsList.Fields("LastCalculated2").Value, #1/1/1990#))
        End If

    End Sub

    ''' <summary>
    ''' Finds the My Symbols folder and, if it is not already present, inserts it at index 0. The
    ''' True result tells LoadAllLists that a folder exists, and LoadAllLists then loads lists into
    ''' Item(0).
    ''' </summary>
    Private Function LoadStaticList(ByVal colFolders As CSymbolListFolderCollection) As Boolean

        If (colFolders Is Nothing) Then colFolders = Me.Folders
        Dim oFolder As CSymbolListFolder = GetMySymbolsFolder(colFolders)

        If ((oFolder IsNot Nothing) AndAlso (colFolders.Contains(oFolder) = False)) Then
            colFolders.Insert(0, oFolder)
        End If

        Return (oFolder IsNot Nothing)

    End Function

    ''' <summary>
    ''' Finds the custom groups folder, places it first, or second when a folder with ID "0" exists,
    ''' and then rebuilds its lists from scratch. There is one list per group in goGroupsManager.
    ''' Its ListID is the group's Symbol and its Count is the group's count. Returns whether the
    ''' folder was found, and False after a logged exception.
    ''' </summary>
    Public Function LoadCustomGroups(ByVal colFolders As CSymbolListFolderCollection) As Boolean

        Dim sNativeException As String = ""

        Try
            If (colFolders Is Nothing) Then colFolders = Me.Folders
            Dim oFolder As CSymbolListFolder = GetMyGroupsFolder(colFolders)

            If (oFolder IsNot Nothing) Then

                If (colFolders.Contains(oFolder) = False) Then
                    If (FindFolderByID(colFolders, "0") Is Nothing) Then
                        colFolders.Insert(0, oFolder)
                    Else
                        colFolders.Insert(1, oFolder)
                    End If
                End If

                ' Clearing first means a repeated call replaces the group lists rather than adding
                ' duplicates.
                oFolder.Lists.Clear()

                For Each oGroup As CCustomGroup In goGroupsManager.Groups.Values

                    Dim oList As New CSymbolList(oGroup.DisplayName, oFolder.FolderID)
                    oList.ListID = oGroup.Symbol
                    oList.SetDefaultProperties(ILanraFenList.enuListType.enuCustomGroup)
                    oList.Count = oGroup.Count
                    oFolder.AddList(oList)

                Next

            End If

            Return (oFolder IsNot Nothing)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' Shows or hides the OmniVest folder according to goGlobals.ShowOmniVestAccounts. When the
    ''' setting is on, the folder is placed like the custom groups folder and its lists are cleared.
    ''' When it is off, the folder is removed if present. The result reflects only whether the
    ''' folder was found, not whether it is shown.
    ''' </summary>
    Public Function LoadOmniVest(ByVal colFolders As CSymbolListFolderCollection) As Boolean

        Dim sNativeException As String = ""

        Try

            If (colFolders Is Nothing) Then colFolders = Me.Folders
            Dim oFolder As CSymbolListFolder = GetOmniVestFolder(colFolders)

            If (oFolder IsNot Nothing) Then

                If (goGlobals.ShowOmniVestAccounts = True) Then

                    If (colFolders.Contains(oFolder) = False) Then
                        If (FindFolderByID(colFolders, "0") Is Nothing) Then
                            colFolders.Insert(0, oFolder)
                        Else
                            colFolders.Insert(1, oFolder)
                        End If
                    End If

                    oFolder.Lists.Clear()

                ElseIf (colFolders.Contains(oFolder) = True) Then

                    colFolders.Remove(oFolder)

                End If

            End If

            Return (oFolder IsNot Nothing)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' Reads the account name, ID and order/position count from the AccountInfo.xml file in
    ''' sAccountPath. There is no Try block, so a missing or malformed file throws to the caller.
    ''' </summary>
    Private Sub ReadAccountInfoFile(ByVal sAccountPath As String, ByRef sName As String, ByRef nId As Integer, ByRef nNumOrdersPositions As Integer)

        'Read XML File...
        Dim oXML As New XmlDocument
        ' A null XmlResolver stops the document from resolving external entities or DTDs while
        ' loading.
        oXML.XmlResolver = Nothing

        'Load an xml and set defaults...
        oXML.Load(sAccountPath & "\" & "AccountInfo.xml")

        'Get the account node...
        Dim oAcctNode As XmlNode = oXML.SelectSingleNode("/AccountInfo")

        'Read the attributes...
        sName = GetXMLValue(oAcctNode, "@Name")
        ' Numeric attributes go through StringToIntegerUS, so they are parsed independently of the
        ' user's locale.
        nId = StringToIntegerUS(GetXMLValue(oAcctNode, "@Id"))
        nNumOrdersPositions = StringToIntegerUS(GetXMLValue(oAcctNode, "@Count"))

    End Sub

    ''' <summary>
    ''' Splits a folder-style account name of the form Name_ID at its last underscore. For example,
    ''' a path ending in "Main_42" gives sAccountName "Main" and nAccountId 42, and any directory
    ''' part is dropped by GetFileName. On a False result the ByRef outputs are left unchanged.
    ''' </summary>
    Public Function ParseOmniVestAccountName(ByVal sAccount As String, ByRef sAccountName As String, ByRef nAccountId As Integer) As Boolean

        Dim sNativeException As String = ""

        Try

            'Check to see if the ID is in the title...  (Name_ID format)
            Dim nUnderscorePos As Integer = sAccount.LastIndexOf("_")

            ' An underscore at position 0 leaves no name, so only a later position counts. -1
            ' means there is no underscore at all.
            If (nUnderscorePos <= 0) Then Return False

            'Get the characters after the underscore in case the ID is there...
            Dim sID As String = sAccount.Substring(nUnderscorePos + 1)

            'Make sure the thing after the underscore is actually a number...
            If (Not IsNumeric(sID) = True) Then Return False

            'Get the name
            sAccountName = IO.Path.GetFileName(sAccount.Substring(0, nUnderscorePos))

            'Convert string ID to integer ID...
            nAccountId = StringToIntegerUS(sID)

            Return True

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)

        End Try

    End Function

    ''' <summary>
    ''' Sets the cached Count of the list with this ID anywhere in Folders. An unknown ID is
    ''' ignored.
    ''' </summary>
    Public Sub UpdateListCount(ByVal sListId As String, ByVal nNewCount As Integer)

        Dim sNativeException As String = ""

        Try

            Dim oList As CSymbolList = FindListByID(Me.Folders, sListId)

            If (oList IsNot Nothing) Then
                oList.Count = nNewCount
            End If

            oList = Nothing

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)

        End Try

    End Sub

    ''' <summary>
    ''' Same as UpdateListCount, but the list is found by name through FindListByName.
    ''' </summary>
    Public Sub UpdateListCountByName(ByVal sListName As String, ByVal nNewCount As Integer)

        Dim sNativeException As String = ""

        Try

            Dim oList As CSymbolList = FindListByName(sListName)

            If (oList IsNot Nothing) Then
                oList.Count = nNewCount
            End If

            oList = Nothing

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeException)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeException, False)

        End Try

    End Sub

    ''' <summary>
    ''' Runs a statement against the DAO database chosen for the list type and returns True when at
    ''' least one row was changed. Nothing is caught here, so database errors reach the caller.
    ''' </summary>
    Friend Function UpdateDBWithListInfo(ByVal sSQLString As String, ByVal nListType As ILanraFenList.enuListType) As Boolean

        Dim dbList As dao.Database = GetCorrectDAODatabase(nListType)

        dbList.Execute(sSQLString)
        Return (dbList.RecordsAffected > 0)

    End Function

    ''' <summary>
    ''' Maps a list type to its ADO connection: system lists for static, custom and system lists,
    ''' and profile lists for OmniVest. Custom groups, which GetCorrectDAODatabase does map, fall to
    ''' Nothing here.
    ''' </summary>
    Private Function GetCorrectDBConnection(ByVal nListType As ILanraFenList.enuListType) As OSUtility.CADOConnection

        Select Case nListType

            Case ILanraFenList.enuListType.enuStaticSymbolList, ILanraFenList.enuListType.enuCustomList, ILanraFenList.enuListType.enuSystemList
                Return DBSystemLists

            Case ILanraFenList.enuListType.enuOmniVest
                'Added 7/5/2006...
                Return DBProfileLists

            Case Else
                'This shouldn't happen after 12/10/03...
                Return Nothing

        End Select

    End Function

    ''' <summary>
    ''' Maps a list type to its DAO database: static, custom, system and custom group lists use
    ''' DAOSystemLists, OmniVest uses the profile database, and any other type gets Nothing.
    ''' </summary>
    Private Function GetCorrectDAODatabase(ByVal nListType As ILanraFenList.enuListType) As dao.Database

        Select Case nListType

            Case ILanraFenList.enuListType.enuCustomList, ILanraFenList.enuListType.enuSystemList, ILanraFenList.enuListType.enuStaticSymbolList, ILanraFenList.enuListType.enuCustomGroup
                Return DAOSystemLists

            Case ILanraFenList.enuListType.enuOmniVest
                'Added 7/5/2006...
                Return goGlobals.gdbProfile

            Case Else
                'This shouldn't happen after 12/10/03...
                Return Nothing

        End Select

    End Function

    ''' <summary>
    ''' Picks the next free list or folder ID. Custom lists, custom groups and OmniVest count
    ''' downward from the current minimum, while static and system lists count upward from the
    ''' maximum. bForList selects the ListID column in the list table, or the FolderID column in the
    ''' folder table. A type not covered by the Select returns 0.
    ''' </summary>
    Private Function GetNewID(ByVal bForList As Boolean, ByVal nListType As ILanraFenList.enuListType) As Integer

        Dim sSQL As String
        Dim rsIDs As dao.Recordset
        Dim dbList As dao.Database

        'Set global syntax...
        If ((bForList = False) AndAlso (nListType = ILanraFenList.enuListType.enuOmniVest)) Then
            ' OmniVest folder IDs are taken from the system lists database, while OmniVest list
            ' IDs come from the profile database.
            dbList = GetCorrectDAODatabase(ILanraFenList.enuListType.enuStaticSymbolList)
        Else
            dbList = GetCorrectDAODatabase(nListType)
        End If

        ' The [MAX/MIN] placeholder is replaced below with MIN or MAX, depending on which
        ' direction the type counts.
        sSQL = String.Format("SELECT [MAX/MIN]([{0}]) AS [MinMaxId] FROM [{1}]", CStr(IIf(bForList, "ListID", "FolderID")),
                             CStr(IIf(bForList, msSQLSymbolListTable, msSQLSymbolFolderTable)))

        'Set specific syntax and get Id...
        Select Case nListType

            Case ILanraFenList.enuListType.enuCustomList, ILanraFenList.enuListType.enuCustomGroup

                sSQL = Replace(sSQL, "[MAX/MIN]", "MIN")

                'Added 7/5/2006...
                If (bForList = True) Then
                    ' For list IDs, rows at or below -1000000 are left out of the minimum, so new
                    ' custom IDs continue from the range above that bound.
                    sSQL &= " WHERE ListId > -1000000"
                End If

                rsIDs = dbList.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset, RecordsetOptionEnum.dbReadOnly)

                Try

                    ' An empty table, a null minimum, or a minimum of 0 or more starts the
                    ' sequence at -1. For example, a minimum of -5 gives -6.
                    If ((rsIDs.EOF = True) OrElse (IsDBNull(rsIDs.Fields("MinMaxId").Value) = True) OrElse (CInt(rsIDs.Fields("MinMaxId").Value) > -1)) Then
                        GetNewID = -1
                    Else    'first item.id - 1
                        GetNewID = CInt(rsIDs.Fields("MinMaxId").Value) - 1
                    End If

                Finally

                    rsIDs.Close()

                End Try

            Case ILanraFenList.enuListType.enuOmniVest

                sSQL = Replace(sSQL, "[MAX/MIN]", "MIN")

                rsIDs = dbList.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset, RecordsetOptionEnum.dbReadOnly)

                Try

                    ' OmniVest IDs start at MYSYMBOLS_LIST_ID_START when there is no row or the
                    ' minimum is above it. Otherwise they continue one below the current minimum.
                    If ((rsIDs.EOF = True) OrElse (IsDBNull(rsIDs.Fields("MinMaxId").Value) = True) OrElse (CInt(rsIDs.Fields("MinMaxId").Value) > MYSYMBOLS_LIST_ID_START)) Then
                        GetNewID = MYSYMBOLS_LIST_ID_START
                    Else    'first item.id - 1
                        GetNewID = CInt(rsIDs.Fields("MinMaxId").Value) - 1
                    End If

                Finally

                    rsIDs.Close()

                End Try

            Case ILanraFenList.enuListType.enuStaticSymbolList, ILanraFenList.enuListType.enuSystemList

                sSQL = Replace(sSQL, "[MAX/MIN]", "MAX")

                rsIDs = dbList.OpenRecordset(sSQL, RecordsetTypeEnum.dbOpenDynaset, RecordsetOptionEnum.dbReadOnly)

                Try

                    ' A missing, null, or less-than-1 maximum starts at 1. For example, a maximum
                    ' of 7 gives 8.
                    If ((rsIDs.EOF = True) OrElse (IsDBNull(rsIDs.Fields("MinMaxId").Value) = True) OrElse (CInt(rsIDs.Fields("MinMaxId").Value) < 1)) Then
                        GetNewID = 1
                    Else    'first item.id + 1
                        GetNewID = CInt(rsIDs.Fields("MinMaxId").Value) + 1
                    End If

                Finally

                    rsIDs.Close()

                End Try

        End Select

    End Function

End Class
