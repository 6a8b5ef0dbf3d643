' Loads the definitions of fundamental screening fields and the industry-group and ETF lookup
' lists from the system-lists database, and applies SQL-based criteria rules to narrow a set of
' symbols. Initialize fills the cached state in a fixed order (fields, both industry-group
' hierarchies, then the ETF category and family tables) and only then sets the initialized flag,
' which GetFields checks so it can load on first use. The Get methods copy the cached ID and name
' arrays out to callers, and goGlobals.ZacksGroupData picks which industry-group set they use.
' Evaluate and Evaluate2 run a rule's SQL text through goDBCD and move failing symbols from a
' caller-owned passed list to a failed list, then update the rule's symbol count.
' UpdateFieldDataPoints computes the range and sample points of a numeric field and writes them to
' the criteria table that ReadFields parses; RaiseFieldsUpdatedEvent re-reads that table and
' notifies listeners.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError
Imports OSUtility
Imports OSUtility.modUtilityMain
Imports EldeLin
Imports OSUtility.modDBUtils

''' <summary>
''' One instance works on one symbol type: mnSymbolType is passed to every goDBCD query in Evaluate
''' and Evaluate2.
''' </summary>
Public Class CFundamentalScans

#Region "Text Constants"
#End Region

#Region "Private Variables/Objects"

    ''' <summary>
    ''' Set only at the end of a completed Initialize; GetFields uses it to load on first use, and
    ''' Terminate clears nothing while it is False.
    ''' </summary>
    Private mbInitialized As Boolean

    Private mnSymbolType As enuSymbolType
    ''' <summary>
    ''' Table with one row per screenable field; ReadFields reads it, and UpdateFieldDataPoints
    ''' writes MinimumValue, MaximumValue, NumDataPoints and DataPointsValues back, matching rows on
    ''' ShortName.
    ''' </summary>
    Private msFundamentalCriteriaTable As String

    Public Sub New(ByVal nSymbolType As enuSymbolType)
        mnSymbolType = nSymbolType
        msFundamentalCriteriaTable = "FundamentalCriteria"
        ' Industry group IDs: 0-9 sectors, 10-99 groups, 100-999 subgroups (ReadMGIndustryGroups and
        ' ReadZacksIndustryGroups fill these and trim the name arrays to the IDs read).
        maIndSectorID = New ArrayList : maIndGroupID = New ArrayList : maIndSubGroupID = New ArrayList
        maIndSectorIDZacks = New ArrayList : maIndGroupIDZacks = New ArrayList : maIndSubGroupIDZacks = New ArrayList
        ' Each name array gets one slot per value in its ID range (10, 90, 900); names are stored
        ' by position, so more rows in one range than that would run past the array.
        ReDim maIndSectorName(9) : ReDim maIndGroupName(89) : ReDim maIndSubGroupName(899)
        ' The ZG set uses the same capacities, but its IDs come from symbol text rather than from
        ' a GroupID column.
        ReDim maIndSectorNameZacks(9) : ReDim maIndGroupNameZacks(89) : ReDim maIndSubGroupNameZacks(899)
    End Sub
    ''' <summary>
    ''' After a completed ReadFields this holds only the accepted fields, in FullName order, and
    ''' mnNumFields equals its length.
    ''' </summary>
    Private matFields() As TypeOmniField
    Private mnNumFields As Integer

    'Industry groups
    Private maIndSectorID As ArrayList
    Private maIndGroupID As ArrayList
    Private maIndSubGroupID As ArrayList
    Private maIndSectorName() As String
    Private maIndGroupName() As String
    Private maIndSubGroupName() As String

    'Zacks industry groups
    Private maIndSectorIDZacks As ArrayList
    Private maIndGroupIDZacks As ArrayList
    Private maIndSubGroupIDZacks As ArrayList
    Private maIndSectorNameZacks() As String
    Private maIndGroupNameZacks() As String
    Private maIndSubGroupNameZacks() As String

    'ETF Categories
    Private manETFFamilyID() As Integer
    ''' <summary>
    ''' Parallel arrays: entry i of each ID array pairs with entry i of the matching name array;
    ''' they stay Nothing until ReadIdNameTable runs with a symbol list manager present.
    ''' </summary>
    Private masETFFamilyName() As String
    Private manETFCategoryID() As Integer
    Private masETFCategoryName() As String

#End Region

#Region "Events"

    ' Introduce the event.
    Public Event FundamentalFieldsChanged()

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Rebuilds all cached data in a fixed order and marks the object initialized only at the very
    ''' end, so on a first call a caught failure leaves mbInitialized False and the next GetFields
    ''' call runs Initialize again.
    ''' </summary>
    Public Sub Initialize()
        Dim sNativeStack As String = String.Empty

        Try

            ' Clears the field list first; on the very first call mbInitialized is False, so this
            ' does nothing.
            Terminate()

            'Read fields
            ReadFields()

            ' The industry-group readers have no handler of their own, so their exceptions
            ' propagate to this Try and skip the later steps.
            ReadMGIndustryGroups()

            ReadZacksIndustryGroups()

            'Read ETF categories
            ReadIdNameTable("Category", manETFCategoryID, masETFCategoryName)
            ' Each call replaces the ByRef arrays with new ones sized to the rows of the named
            ' table.
            ReadIdNameTable("Family", manETFFamilyID, masETFFamilyName)

            mbInitialized = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' Runs only when FilterNativeException accepts the exception; as a When filter it is
            ' evaluated before the stack unwinds, while Marshal.GetExceptionPointers still
            ' describes this exception. Functions that reach such a handler fall off the end and
            ' return their type's default (False, 0 or Nothing).
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Public Sub Terminate()
        Dim sNativeStack As String = String.Empty

        Try
            ' Nothing has been loaded yet, so there is nothing to clear.
            If Not mbInitialized Then
                Exit Sub
            End If

            ' Only the field list is reset; the industry-group arrays, the ETF arrays and
            ' mbInitialized are left as they are.
            ReDim matFields(-1)
            mnNumFields = 0

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Public Function ParseScript(ByVal oRule As CCriteriaRule, ByRef sErrors As String) As Boolean
        Dim sNativeStack As String = String.Empty

        Try

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Removes from colPassed each symbol that matches sListCriteria but fails the rule, by asking
    ''' the database for exactly that set; it queries the whole symbol universe rather than only
    ''' colPassed. Returns True on success and False if the handler caught an error.
    ''' </summary>
    Public Function Evaluate(ByVal sListCriteria As String, _
    ByVal nTotalSymbols As Integer, ByVal oRule As CCriteriaRule, _
    ByVal colPassed As SortedList, ByVal colFailed As SortedList) As Boolean
        Dim sNativeStack As String = String.Empty
        Dim sFilterText As String
        Dim tSymbols() As TypeSymbol
        Dim nIndex As Integer
        Dim nNumSymbols As Integer

        Try

            ' Example: list criteria Price > 5 and rule text PE < 20 give (Price > 5) AND NOT (PE
            ' < 20); the parentheses stop an OR inside either part from binding across the AND.
            sFilterText = "(" & sListCriteria & ") AND NOT (" & oRule.SQLText & ")"
            ' Fills tSymbols and nNumSymbols with symbols of mnSymbolType, using the "US"
            ' argument, that match the filter.
            goDBCD.GetSymbolListSQL("US", mnSymbolType, sFilterText, False, True, tSymbols, nNumSymbols)

            For nIndex = 0 To nNumSymbols - 1

                ' SortedList.Add throws on a duplicate key, so a symbol that already failed an
                ' earlier rule keeps its first entry; Remove of a key that is absent does nothing.
                If Not colFailed.Contains(tSymbols(nIndex).sSymbol) Then
                    'Add symbol to failed list
                    colFailed.Add(tSymbols(nIndex).sSymbol, tSymbols(nIndex))
                End If

                'Remove symbol from list
                colPassed.Remove(tSymbols(nIndex).sSymbol)

            Next nIndex

            'Set symbol Count
            oRule.SymbolCount = colPassed.Count

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Evaluation function that works with a list of previously passing symbols as input instead of all symbols
    ''' </summary>
    ''' <param name="sListCriteria"></param>
    ''' <param name="nTotalSymbols"></param>
    ''' <param name="oRule"></param>
    ''' <param name="colPassed"></param>
    ''' <param name="colFailed"></param>
    Public Function Evaluate2(ByVal sListCriteria As String, _
    ByVal nTotalSymbols As Integer, ByVal oRule As CCriteriaRule, _
    ByVal colPassed As SortedList, ByVal colFailed As SortedList) As Boolean
        Dim sNativeStack As String = String.Empty
        Dim sFilterText As String
        Dim tSymbols() As TypeSymbol
        Dim nIndex As Integer
        Dim nNumSymbols As Integer

        Try

            ' An empty passed list skips the query, and SymbolCount is then set to 0.
            If colPassed.Count > 0 Then
                Dim arSymbols As ArrayList = New ArrayList(colPassed.Count)
                ' Unlike Evaluate, this selects the symbols that pass both the list criteria and
                ' the rule, then intersects them with colPassed, so only symbols that are already
                ' passing can stay.
                sFilterText = "(" & sListCriteria & ") AND (" & oRule.SQLText & ")"
                goDBCD.GetSymbolListSQL("US", mnSymbolType, sFilterText, False, True, tSymbols, nNumSymbols)

                ' arSymbols gathers only the query results that are already in colPassed; the
                ' other symbols returned are ignored.
                For nIndex = 0 To nNumSymbols - 1
                    If colPassed.Contains(tSymbols(nIndex).sSymbol) Then
                        arSymbols.Add(tSymbols(nIndex).sSymbol)
                    End If
                Next nIndex

                ' Matching counts mean every passed symbol came back, so the removal pass is
                ' skipped. Example: passed {A,B,C} and a query returning {A,C,D} give arSymbols
                ' {A,C}, so B moves to colFailed.
                If colPassed.Count <> arSymbols.Count Then
                    Dim sSymbol As String
                    ' Walks backwards so that RemoveAt does not shift the indexes still to be
                    ' visited.
                    For nIndex = colPassed.Count - 1 To 0 Step -1
                        sSymbol = Convert.ToString(colPassed.GetKey(nIndex))
                        If Not arSymbols.Contains(sSymbol) Then
                            If Not colFailed.Contains(sSymbol) Then
                                ' Moves the value already held in colPassed for that symbol; a
                                ' symbol already in colFailed keeps its earlier entry.
                                colFailed.Add(sSymbol, colPassed.GetByIndex(nIndex))
                            End If
                            colPassed.RemoveAt(nIndex)
                        End If
                    Next nIndex
                End If
            End If

            'Set symbol Count
            oRule.SymbolCount = colPassed.Count

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds matFields from the criteria table and keeps only fields whose ShortName matches a
    ''' column in Symbols or SymbolStats and whose list of data points is consistent. nIndex2 is a
    ''' write cursor: the slot of a rejected row is reused by the next row, and the array is trimmed
    ''' after the loop.
    ''' </summary>
    Public Sub ReadFields()
        Dim sNativeStack As String = String.Empty
        Dim sProcedure As String = "ReadFields"
        Dim nIndex As Integer
        Dim nIndex2 As Integer
        Dim sSQLText As String
        Dim rsFields As DataTable
        Dim rsSymbols As DataTable
        Dim rsSymbolStats As DataTable
        Dim bFieldOK As Boolean
        Dim acolPoints As System.Collections.Generic.List(Of String)
        Dim scolNames As DataColumnCollection
        Dim scolNames2 As DataColumnCollection
        Dim dcColumn As DataColumn

        Try

            'Default values
            ReDim matFields(-1)
            mnNumFields = 0

            ' Without the table, the field list stays empty and mnNumFields stays 0.
            If Not goSymbolListManager.DBSystemLists.TableExists(msFundamentalCriteriaTable) Then
                Log(sProcedure, "{0}: Table does not exists. Upgrade to OmniScan with dbu files.", msFundamentalCriteriaTable)
                Exit Sub
            End If

            sSQLText = String.Format("SELECT * FROM {0} ORDER BY [FullName] ASC", msFundamentalCriteriaTable)
            rsFields = goSymbolListManager.DBSystemLists.GetDataTable(sSQLText, msFundamentalCriteriaTable)
            ' The array is sized for every row up front; rejected rows are cut off by the trim
            ' after the loop.
            mnNumFields = rsFields.Rows.Count

            ReDim matFields(mnNumFields - 1)

            ' Only the column schema of these one-row results is used, to find each field's column
            ' and its data type and width.
            sSQLText = "SELECT TOP 1 * FROM Symbols"
            rsSymbols = goSymbolListManager.DBSystemLists.GetDataTable(sSQLText, "Symbols")
            scolNames = rsSymbols.Columns

            sSQLText = "SELECT TOP 1 * FROM [SymbolStats]"
            rsSymbolStats = goSymbolListManager.DBSystemLists.GetDataTable(sSQLText, "SymbolStats")
            scolNames2 = rsSymbolStats.Columns

            nIndex2 = 0
            For nIndex = 0 To mnNumFields - 1

                bFieldOK = True

                matFields(nIndex2).sName = rsFields.Rows(nIndex).Item("FullName")
                matFields(nIndex2).sDescription = rsFields.Rows(nIndex).Item("Description")
                matFields(nIndex2).sAbbreviation = rsFields.Rows(nIndex).Item("ShortName")
                ' These bounds are the ones UpdateFieldDataPoints writes for numeric fields.
                matFields(nIndex2).decMin = rsFields.Rows(nIndex).Item("MinimumValue")
                matFields(nIndex2).decMax = rsFields.Rows(nIndex).Item("MaximumValue")

                'Determine field type if column is missing from Symbols Table.
                'Need to go to SymbolStats Table to see if column is there.
                'If it's not there either, then do not add to array of fields as it is not supported by OmniScan.

                dcColumn = scolNames.Item(matFields(nIndex2).sAbbreviation)

                ' DataColumnCollection.Item returns Nothing for an unknown name, so a field
                ' missing from Symbols is looked up in SymbolStats, and a field found in neither
                ' is dropped.
                If dcColumn Is Nothing Then
                    dcColumn = scolNames2.Item(matFields(nIndex2).sAbbreviation)
                End If

                If dcColumn Is Nothing Then
                    bFieldOK = False
                Else
                    ' Type and width come from the column that was found, so a ShortName present
                    ' in both tables takes the definition from Symbols.
                    matFields(nIndex2).nType = GetColumnData(dcColumn)

                    'Display type
                    matFields(nIndex2).nDisplayType = rsFields.Rows(nIndex).Item("DisplayType")

                    matFields(nIndex2).nWidth = GetColumnWidth(dcColumn)

                    If matFields(nIndex2).IsNumeric Then
                        ' A null NumDataPoints counts as 0, which keeps the field but logs that it
                        ' has no points.
                        matFields(nIndex2).nNumPoints = ScreenForNull(rsFields.Rows(nIndex).Item("NumDataPoints"), 0)

                        ' A negative count matches neither branch: the field is kept with no point
                        ' array. UpdateFieldDataPoints stores -1 when it cannot compute points.
                        If matFields(nIndex2).nNumPoints = 0 Then
                            LogMsg(sProcedure, " *{0}: No data points for this field.", matFields(nIndex2).sName)
                        ElseIf matFields(nIndex2).nNumPoints > 0 Then
                            ' Example: NumDataPoints 3 with "1.5,2,10" gives three parts and
                            ' adPointValues {1.5, 2, 10}; with "1.5,2" the counts differ and the
                            ' field is dropped. A null or empty value splits into one empty part.
                            acolPoints = Split(ScreenForNull(rsFields.Rows(nIndex).Item("DataPointsValues"), ""), ",").ToList

                            If acolPoints.Count <> matFields(nIndex2).nNumPoints Then
                                LogMsg(sProcedure, " *{0}: Invalid number of data points for this field.", matFields(nIndex2).sName)
                                bFieldOK = False
                            Else
                                ReDim matFields(nIndex2).adPointValues(matFields(nIndex2).nNumPoints - 1)

                                For nIndex1 As Integer = 0 To acolPoints.Count - 1
                                    ' Parsed with the US-format helper, to match the NumericToUS
                                    ' text that UpdateFieldDataPoints writes.
                                    matFields(nIndex2).adPointValues(nIndex1) = StringToNumericUS(acolPoints.Item(nIndex1))
                                Next nIndex1
                            End If
                        End If
                    Else
                        ' Non-numeric fields never carry data points.
                        matFields(nIndex2).nNumPoints = 0
                    End If
                End If

                ' Only an accepted field moves the write cursor forward.
                If bFieldOK Then nIndex2 += 1

            Next nIndex

            ' Example: 40 rows with 3 rejected leave nIndex2 at 37, so the array shrinks to 37
            ' entries; if every row is rejected, ReDim Preserve to -1 leaves an empty array.
            If nIndex2 <> mnNumFields Then
                mnNumFields = nIndex2
                ReDim Preserve matFields(mnNumFields - 1)
            End If


            ' Reached only on the path with no exception; the early exit and the catch path skip
            ' these calls.
            rsSymbolStats.Dispose()
            rsFields.Dispose()
            rsSymbols.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Sorts the IndustryGroups rows into sectors, groups and subgroups by the size of GroupID,
    ''' adding each ID to its ArrayList and its name at the matching position in the name array. IDs
    ''' of 1000 and above are ignored, and any ID below 10, negative ones included, counts as a
    ''' sector. There is no Try, so errors reach Initialize's handler.
    ''' </summary>
    Private Sub ReadMGIndustryGroups()

        Dim sTable As String
        Dim sSQLText As String
        Dim rsIndustryGroups As DataTable
        Dim nGroupID As Integer
        Dim sGroupName As String
        Dim nIndex As Integer

        sTable = "IndustryGroups"

        ' With no symbol list manager, the ID lists stay empty and the name arrays keep their
        ' constructor sizes.
        If Not (goSymbolListManager Is Nothing) Then

            'Retrieve all groups
            sSQLText = String.Format("SELECT * FROM {0} ", sTable)
            rsIndustryGroups = goSymbolListManager.DBSystemLists.GetDataTable(sSQLText, sTable)

            For nIndex = 0 To rsIndustryGroups.Rows.Count - 1
                nGroupID = rsIndustryGroups.Rows(nIndex).Item("GroupID")
                sGroupName = rsIndustryGroups.Rows(nIndex).Item("GroupName")
                ' Example: GroupIDs 3, 45 and 452 go to the sector, group and subgroup lists, each
                ' at index 0 of its own name array.
                If nGroupID < 10 Then
                    'Sector
                    maIndSectorID.Add(nGroupID)
                    maIndSectorName.SetValue(sGroupName, maIndSectorID.Count - 1)
                ElseIf nGroupID < 100 Then
                    'Group
                    maIndGroupID.Add(nGroupID)
                    maIndGroupName.SetValue(sGroupName, maIndGroupID.Count - 1)
                ElseIf nGroupID < 1000 Then
                    'SubGroup
                    maIndSubGroupID.Add(nGroupID)
                    maIndSubGroupName.SetValue(sGroupName, maIndSubGroupID.Count - 1)
                End If
            Next

            'Resize for 0-base index
            ReDim Preserve maIndSectorName(maIndSectorID.Count - 1)
            ' Trims each name array to its ID count, so name i pairs with ID i and the Get methods
            ' can copy both whole; a level with no rows ends up as an empty array.
            ReDim Preserve maIndGroupName(maIndGroupID.Count - 1)
            ReDim Preserve maIndSubGroupName(maIndSubGroupID.Count - 1)

        End If

    End Sub

    ''' <summary>
    ''' Builds the second hierarchy from group-type symbols whose code starts with ZG. The level
    ''' comes from the symbol's length (5, 8 or 11), and the ID from its last three characters,
    ''' converted by StringToIntegerUS; other lengths are skipped. As in ReadMGIndustryGroups,
    ''' errors propagate to Initialize.
    ''' </summary>
    Private Sub ReadZacksIndustryGroups()

        Dim sSQLText As String
        Dim rsIndustryGroups As DataTable
        Dim nGroupID As Integer
        Dim sGroupName As String
        Dim nIndex As Integer
        Dim sSymbol As String

        If Not (goSymbolListManager Is Nothing) Then

            'Retrieve all group symbols
            sSQLText = String.Format("SELECT * FROM [Symbols] WHERE [Type]={0} AND Symbol LIKE 'ZG%'", CInt(enuSymbolType.enuSymbolTypeGroup))
            rsIndustryGroups = goSymbolListManager.DBSystemLists.GetDataTable(sSQLText, "Symbols")

            For nIndex = 0 To rsIndustryGroups.Rows.Count - 1
                sSymbol = rsIndustryGroups.Rows(nIndex).Item("Symbol")
                sGroupName = rsIndustryGroups.Rows(nIndex).Item("Name")
                If sSymbol.Length = 5 Then
                    'sector
                    nGroupID = StringToIntegerUS(sSymbol.Substring(2))
                    ' Example: a five-character symbol such as ZG123 is a sector whose ID comes
                    ' from "123"; an eight-character symbol takes its group ID only from
                    ' characters 6 to 8.
                    maIndSectorIDZacks.Add(nGroupID)
                    maIndSectorNameZacks.SetValue(sGroupName, maIndSectorIDZacks.Count - 1)
                ElseIf sSymbol.Length = 8 Then
                    'group
                    nGroupID = StringToIntegerUS(sSymbol.Substring(5))
                    maIndGroupIDZacks.Add(nGroupID)
                    maIndGroupNameZacks.SetValue(sGroupName, maIndGroupIDZacks.Count - 1)
                ElseIf sSymbol.Length = 11 Then
                    'subsector
                    nGroupID = StringToIntegerUS(sSymbol.Substring(8))
                    maIndSubGroupIDZacks.Add(nGroupID)
                    maIndSubGroupNameZacks.SetValue(sGroupName, maIndSubGroupIDZacks.Count - 1)
                End If
            Next

            'Resize for 0-base index
            ReDim Preserve maIndSectorNameZacks(maIndSectorIDZacks.Count - 1)
            ' Same trimming as in ReadMGIndustryGroups, keeping IDs and names aligned by index.
            ReDim Preserve maIndGroupNameZacks(maIndGroupIDZacks.Count - 1)
            ReDim Preserve maIndSubGroupNameZacks(maIndSubGroupIDZacks.Count - 1)

        End If

    End Sub

    ''' <summary>
    ''' Replaces both ByRef arrays with new ones sized to the row count and fills them in row order
    ''' from the Id and Name columns. An empty table gives zero-length arrays, and a missing symbol
    ''' list manager leaves the arrays as they were.
    ''' </summary>
    Private Sub ReadIdNameTable(ByVal sTable As String, ByRef anIds() As Integer, ByRef asNames() As String)

        Dim sSQLText As String
        Dim oDataTable As DataTable
        Dim nIndex As Integer

        If Not (goSymbolListManager Is Nothing) Then

            'Retrieve all groups
            sSQLText = String.Format("SELECT * FROM [{0}]", sTable)
            oDataTable = goSymbolListManager.DBSystemLists.GetDataTable(sSQLText, sTable)

            ReDim anIds(oDataTable.Rows().Count - 1)
            ReDim asNames(oDataTable.Rows().Count - 1)

            For nIndex = 0 To oDataTable.Rows().Count - 1
                anIds(nIndex) = oDataTable.Rows(nIndex).Item("Id")
                asNames(nIndex) = oDataTable.Rows(nIndex).Item("Name")
            Next

        End If

    End Sub

    ''' <summary>
    ''' Copies the subgroup IDs and names into the caller's arrays and returns their count;
    ''' goGlobals.ZacksGroupData chooses the ZG-based lists over the GroupID-based ones. When
    ''' nothing is loaded it returns 0 and leaves the caller's arrays unchanged.
    ''' </summary>
    Public Function GetSubGroups(ByRef anSubGroupIDs() As Integer, ByRef anSubGroupNames() As String) As Integer
        Dim sNativeStack As String = String.Empty

        Try

            If goGlobals.ZacksGroupData Then

                If maIndSubGroupIDZacks Is Nothing Or maIndSubGroupIDZacks.Count < 1 Then
                    Return 0
                End If

                ' The caller's arrays are resized to exactly the count; Preserve keeps their old
                ' contents, but CopyTo then overwrites every slot.
                ReDim Preserve anSubGroupIDs(maIndSubGroupIDZacks.Count - 1)
                ReDim Preserve anSubGroupNames(maIndSubGroupIDZacks.Count - 1)

                ' ArrayList.CopyTo unboxes the stored Integer IDs into the Integer array; the name
                ' array has the same length because of the trim in the read methods.
                maIndSubGroupIDZacks.CopyTo(anSubGroupIDs, 0)
                maIndSubGroupNameZacks.CopyTo(anSubGroupNames, 0)

                Return maIndSubGroupIDZacks.Count

            Else

                If maIndSubGroupID Is Nothing Or maIndSubGroupID.Count < 1 Then
                    Return 0
                End If

                ReDim Preserve anSubGroupIDs(maIndSubGroupID.Count - 1)
                ReDim Preserve anSubGroupNames(maIndSubGroupID.Count - 1)

                maIndSubGroupID.CopyTo(anSubGroupIDs, 0)
                maIndSubGroupName.CopyTo(anSubGroupNames, 0)

                Return maIndSubGroupID.Count

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function
    ''' <summary>
    ''' Same scheme as GetSubGroups, applied to the group level.
    ''' </summary>
    Public Function GetGroups(ByRef anGroupIDs() As Integer, ByRef anGroupNames() As String) As Integer
        Dim sNativeStack As String = String.Empty

        Try

            If goGlobals.ZacksGroupData Then

                If maIndGroupIDZacks Is Nothing Or maIndGroupIDZacks.Count < 1 Then
                    Return 0
                End If

                ReDim Preserve anGroupIDs(maIndGroupIDZacks.Count - 1)
                ReDim Preserve anGroupNames(maIndGroupIDZacks.Count - 1)

                maIndGroupIDZacks.CopyTo(anGroupIDs, 0)
                maIndGroupNameZacks.CopyTo(anGroupNames, 0)

                Return maIndGroupIDZacks.Count

            Else

                If maIndGroupID Is Nothing Or maIndGroupID.Count < 1 Then
                    Return 0
                End If

                ReDim Preserve anGroupIDs(maIndGroupID.Count - 1)
                ReDim Preserve anGroupNames(maIndGroupID.Count - 1)

                maIndGroupID.CopyTo(anGroupIDs, 0)
                maIndGroupName.CopyTo(anGroupNames, 0)

                Return maIndGroupID.Count

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Same scheme as GetSubGroups, applied to the sector level.
    ''' </summary>
    Public Function GetSectors(ByRef anSectorIDs() As Integer, ByRef anSectorNames() As String) As Integer
        Dim sNativeStack As String = String.Empty

        Try

            If goGlobals.ZacksGroupData Then

                If maIndSectorIDZacks Is Nothing Or maIndSectorIDZacks.Count < 1 Then
                    Return 0
                End If

                ReDim Preserve anSectorIDs(maIndSectorIDZacks.Count - 1)
                ReDim Preserve anSectorNames(maIndSectorIDZacks.Count - 1)

                maIndSectorIDZacks.CopyTo(anSectorIDs, 0)
                maIndSectorNameZacks.CopyTo(anSectorNames, 0)

                Return maIndSectorIDZacks.Count

            Else

                If maIndSectorID Is Nothing Or maIndSectorID.Count < 1 Then
                    Return 0
                End If

                ReDim Preserve anSectorIDs(maIndSectorID.Count - 1)
                ReDim Preserve anSectorNames(maIndSectorID.Count - 1)

                maIndSectorID.CopyTo(anSectorIDs, 0)
                maIndSectorName.CopyTo(anSectorNames, 0)

                Return maIndSectorID.Count

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Copies the family IDs and names loaded from the Family table; returns 0 when that table was
    ''' empty or never read.
    ''' </summary>
    Public Function GetETFFamilies(ByRef anETFFamilyIDs() As Integer, ByRef asETFFamilyNames() As String) As Integer
        Dim sNativeStack As String = String.Empty

        Try

            If manETFFamilyID Is Nothing OrElse manETFFamilyID.Length = 0 Then
                Return 0
            End If

            ReDim anETFFamilyIDs(manETFFamilyID.Length)
            ReDim asETFFamilyNames(manETFFamilyID.Length)

            ' Both cached arrays have the same length, because ReadIdNameTable sizes them
            ' together.
            manETFFamilyID.CopyTo(anETFFamilyIDs, 0)
            masETFFamilyName.CopyTo(asETFFamilyNames, 0)

            Return manETFFamilyID.Length

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Same as GetETFFamilies, for the Category table.
    ''' </summary>
    Public Function GetETFCategories(ByRef anETFCategoryIDs() As Integer, ByRef asETFCategoryNames() As String) As Integer
        Dim sNativeStack As String = String.Empty

        Try

            If manETFCategoryID Is Nothing OrElse manETFCategoryID.Length = 0 Then
                Return 0
            End If

            ReDim anETFCategoryIDs(manETFCategoryID.Length)
            ReDim asETFCategoryNames(manETFCategoryID.Length)

            manETFCategoryID.CopyTo(anETFCategoryIDs, 0)
            masETFCategoryName.CopyTo(asETFCategoryNames, 0)

            Return manETFCategoryID.Length

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function


    ''' <summary>
    ''' Resolves a subgroup code to its name. A code starting with MG or ZG, in any case, is parsed
    ''' after the prefix; a bare number is used as it is; other non-empty text is returned
    ''' uppercased as its own name; an empty string gives an empty result. ZG codes search the ZG
    ''' lists, all other codes search the GroupID lists, and no match returns an empty string.
    ''' </summary>
    Public Function GetSubGroupName(ByVal sSubGroupID As String) As String
        Dim sNativeStack As String = String.Empty
        Dim nIndex As Integer
        Dim nSubGroupID As Integer

        Try

            sSubGroupID = sSubGroupID.ToUpper()

            'Check for zacks/MG group identifiers
            If sSubGroupID.StartsWith("MG") OrElse sSubGroupID.StartsWith("ZG") Then
                ' Integer.Parse throws on text after the prefix that is not digits, such as MGX1,
                ' so that case goes to the exception handler.
                nSubGroupID = Integer.Parse(sSubGroupID.Substring(2))
            ElseIf sSubGroupID.Length > 0 Then
                If IsNumeric(sSubGroupID) Then
                    nSubGroupID = Integer.Parse(sSubGroupID)
                Else
                    'Return ID as name
                    Return sSubGroupID
                End If
            Else
                'No ID, Return empty string
                Return ""
            End If

            ' Example: "zg123" becomes ZG123 and searches the ZG subgroup IDs for 123, while "452"
            ' and "MG452" both search the GroupID subgroups for 452.
            If sSubGroupID.StartsWith("ZG") Then
                'Resort to Zacks G names
                For nIndex = 0 To maIndSubGroupIDZacks.Count - 1
                    If CInt(maIndSubGroupIDZacks(nIndex)) = nSubGroupID Then
                        Return maIndSubGroupNameZacks(nIndex)
                    End If
                Next nIndex
            Else
                For nIndex = 0 To maIndSubGroupID.Count - 1
                    If CInt(maIndSubGroupID(nIndex)) = nSubGroupID Then
                        Return maIndSubGroupName(nIndex)
                    End If
                Next nIndex
            End If

            'Not found
            Return ""

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function
    'NOTE: This logic is in modDBUtils, but it was placed there because it was needed in TOCOM code
    ' but doesn't belong there and should be moved to EldeLin
    Public Shared Function GetColumnData(ByVal dcColumn As DataColumn) As enuFieldType
        ' Maps a column's .NET type to the field type enum. Int16 and Int32 both map to
        ' enuFieldTypeLong, and any other type, Decimal for instance, throws; if the handler
        ' catches that, the function returns the enum's zero value.
        Dim sNativeStack As String = String.Empty

        Try

            ' Select Case compares Type objects for equality, so only the exact type matches.
            Select Case dcColumn.DataType
                Case GetType(DateTime)
                    Return enuFieldType.enuFieldTypeDate
                Case GetType(Boolean)
                    Return enuFieldType.enuFieldTypeBoolean
                Case GetType(String)
                    Return enuFieldType.enuFieldTypeString
                Case GetType(Int32)
                    Return enuFieldType.enuFieldTypeLong
                Case GetType(Single)
                    Return enuFieldType.enuFieldTypeSingle
                Case GetType(Double)
                    Return enuFieldType.enuFieldTypeDouble
                Case GetType(Int16)
                    Return enuFieldType.enuFieldTypeLong
                Case Else
                    Throw New ApplicationException(String.Format("Column type not handled: {0}", dcColumn.DataType))
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    'NOTE: This logic is in modDBUtils, but it was placed there because it was needed in TOCOM code
    ' but doesn't belong there and should be moved to EldeLin
    Public Shared Function GetColumnWidth(ByVal dcColumn As DataColumn) As Integer
        ' DataColumn.MaxLength is -1 when no maximum is set, as for non-string columns, and that
        ' becomes 0; a text column with MaxLength 50 returns 50.
        Dim sNativeStack As String = String.Empty

        Try

            Return If(dcColumn.MaxLength < 0, 0, dcColumn.MaxLength)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Loads on first use, then returns the cached array itself, not a copy, together with the
    ''' count. Changes made to elements through atFields affect the cache, and because ReadFields
    ''' always builds a new array, an array obtained earlier does not see later reloads.
    ''' </summary>
    Public Function GetFields(ByRef atFields() As TypeOmniField) As Integer
        Dim sNativeStack As String = String.Empty

        Try

            If Not mbInitialized Then
                Initialize()
            End If

            atFields = matFields
            Return mnNumFields

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    'NOTE: This function must not be executed when the app is in a multithreaded state
    Public Sub UpdateFieldDataPoints(ByVal tField As TypeOmniField)
        ' Recomputes a numeric field's range and up to 101 sample points from stock symbols in
        ' SYMBOLS, and stores them in the criteria table in the comma format that ReadFields
        ' parses. Values are read in ascending order, and roughly every (rows \ 100)th one is
        ' kept. Non-numeric fields, fields with no values and fields with fewer than 100 values
        ' are stored with NumDataPoints -1, an empty list and 0 for both bounds.
        Dim sNativeStack As String = String.Empty
        Dim sSQLText As String
        Dim rsTemp As System.Data.Common.DbDataReader
        Dim nInterval As Integer
        Dim nNumRows As Integer
        Dim nNumPoints As Integer
        Dim dMin As Double
        Dim dMax As Double
        Dim dCurValue As Double
        Dim adNumPoints() As Double
        Dim sPoints As String
        Dim sWhere As String
        Dim nIndex As Integer
        Dim oOLDB As CADOConnection

        Try

            ' 101 slots (0 to 100), matching the nNumPoints < 101 caps below.
            ReDim adNumPoints(100)

            oOLDB = goSymbolListManager.DBSystemLists

            If Not tField.IsNumeric Then
                'Handle invalid field type
                nNumPoints = -1
                sPoints = ""
            Else
                'Handle numeric fields
                sWhere = " WHERE ([" + tField.sAbbreviation + "] IS NOT NULL AND [Type]=" + NumericToUS(enuSymbolType.enuSymbolTypeStock) + " AND Right(Symbol,2) NOT IN ('.A','.B','C'))"

                'Get number of rows
                sSQLText = "SELECT Count([" + tField.sAbbreviation + "]) FROM SYMBOLS " + sWhere
                ' The count and the ordered read share one WHERE clause: non-null values of
                ' stock-type symbols, excluding symbols whose last two characters are in the
                ' listed suffixes. So the count matches the rows returned.
                nNumRows = oOLDB.ExecuteScalar(sSQLText)

                If nNumRows = 0 Then
                    nNumPoints = -1
                    sPoints = ""
                Else
                    'Get item retrieval array
                    sSQLText = "SELECT [" + tField.sAbbreviation + "] FROM SYMBOLS " + sWhere + " ORDER BY [" + tField.sAbbreviation + "] ASC"
                    rsTemp = oOLDB.GetDataReader(sSQLText)

                    'Determine the interval between data points
                    nInterval = nNumRows \ 100

                    ' Integer division: 250 rows give an interval of 2, while 99 rows or fewer
                    ' give 0, which is too few to sample.
                    If nInterval = 0 Then
                        Log(tField.sAbbreviation & ": Two few values to calculate data points (" & nNumRows & ")")
                        nNumPoints = -1
                        sPoints = ""
                    Else
                        dMin = Double.MaxValue
                        dMax = Double.MinValue

                        While rsTemp.Read

                            ' The sample is taken before the current row is read, so it records
                            ' the previous row's value; the very first sample is the initial 0,
                            ' which is later replaced by dMin.
                            If nNumPoints < 101 Then    'check to not go over limit of fields in table
                                ' Example with 200 rows and interval 2: samples at nIndex 0, 2,
                                ' ..., 198 give 100 points, and after the loop nIndex is 200, so
                                ' the last row's value becomes the 101st point.
                                If nIndex Mod nInterval = 0 Then
                                    adNumPoints(nNumPoints) = dCurValue
                                    nNumPoints += 1
                                End If
                            End If

                            dCurValue = rsTemp.Item(tField.sAbbreviation)

                            If dCurValue < dMin Then dMin = dCurValue
                            If dCurValue > dMax Then dMax = dCurValue

                            nIndex += 1

                        End While

                        'Handle if the last value was the closing value but was not selected because we get number of pts rounded, so the last row value was not always selected
                        If nNumPoints < 101 Then    'check to not go over limit of fields in table
                            If nIndex > 0 AndAlso nIndex Mod nInterval = 0 Then
                                adNumPoints(nNumPoints) = dCurValue
                                nNumPoints += 1
                            End If
                        End If

                        ' Forces the two ends of the list to the extremes: the last point becomes
                        ' the maximum rounded to four places, and the first becomes the minimum.
                        adNumPoints(nNumPoints - 1) = Math.Round(dMax, 4)
                        adNumPoints(0) = dMin

                        ' Each point is rounded to four decimals and written with NumericToUS,
                        ' comma-separated, which is the text ReadFields splits and parses.
                        sPoints = NumericToUS(Math.Round(adNumPoints(0), 4))

                        For nIndex = 1 To nNumPoints - 1
                            sPoints &= "," & NumericToUS(Math.Round(adNumPoints(nIndex), 4))
                        Next nIndex
                    End If

                    ' The reader is closed on both the sampled path and the too-few-values path.
                    rsTemp.Close()
                End If
            End If

            ' Writes the bounds, the count and the point list to the criteria row whose ShortName
            ' equals the field's abbreviation, passed through SQLFixup.
            sSQLText = String.Format("UPDATE {0} SET [MinimumValue] = " & NumericToUS(dMin) & ",[MaximumValue] = " & NumericToUS(dMax) & ",[NumDataPoints] = " & NumericToUS(nNumPoints) & ",[DataPointsValues] = '" & sPoints & "' WHERE [ShortName] = '" & SQLFixup(tField.sAbbreviation) & "'", msFundamentalCriteriaTable)
            oOLDB.ExecuteNonQuery(sSQLText)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Re-reads the field list before raising FundamentalFieldsChanged, so handlers that call
    ''' GetFields get the new definitions.
    ''' </summary>
    Public Sub RaiseFieldsUpdatedEvent()
        Dim sNativeStack As String = String.Empty

        Try

            ReadFields()

            RaiseEvent FundamentalFieldsChanged()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub


#End Region

End Class
