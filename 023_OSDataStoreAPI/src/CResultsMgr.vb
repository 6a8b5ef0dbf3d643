' Keeps one strategy's results in a table inside a DAO database supplied by the caller. Initialize
' derives the table name from the strategy, creates the table and its three indexes when absent,
' and refuses an existing table that lacks them. It then rebuilds four parameterized QueryDefs
' named after the table, which the Item property hands out by name. GetResult opens a table-type
' recordset on the seek index and passes it, with this manager, to a new CResult. The delete
' methods prune rows by focus list, by keep filter or by symbol, or drop the whole table, and two
' shared helpers write and read length-prefixed strings.
Option Strict Off
Option Explicit On

Imports System.IO
Imports dao
Imports EldeLin
Imports OSUtility.modUtility
Imports EldeLin.modOTError
Imports EldeLin.modCOMBase
Imports OSUtility.modDBUtils
Imports EldeLin.modConst
Imports System.Runtime.InteropServices

''' <summary>
''' The two GUIDs are the class and interface identities COM clients bind to, so changing them
''' breaks existing registrations.
''' </summary>
<ComClass("E1BA3115-6EFC-4019-B7D4-EEEE59384537", "45DC75DC-3AA4-4668-864D-A4B8BC63055C")>
Public Class CResultsMgr

    'Class Name Prefix
    'm   Private Class Level Variable
    'mo  Private Class Level Variable - STL Object
    'mv  Private Class Level Variable - STL as Variant DataType
    'p   Property Procedure Variables
    'o   Method Procedure Object Variables
    'd   Method Procedure Dependent Variables
    'g   Global Private Variables
    'sn  Small Local Variables

    Private Const RESULTS_PREFIX As String = "Results_"
    ''' <summary>
    ''' These suffixes are appended to the table name, so table Results_T gets a QueryDef named
    ''' Results_T_INSERT_RESULTS. SetupQueryDefs deletes and recreates exactly these four names.
    ''' </summary>
    Private Const QUERYDEF_INSERT_NAME As String = "_INSERT_RESULTS"
    Private Const QUERYDEF_UPDATE_NAME As String = "_UPDATE_RESULTS"
    Private Const QUERYDEF_DELETE_ALL_NAME As String = "_DELETE_ALL_RESULTS"
    Private Const QUERYDEF_DELETE_ITEM_NAME As String = "_DELETE_ITEM_RESULTS"

    ''' <summary>
    ''' Index names are built the same way, for example Results_T_SEEK_RESULTS. CreateResultsTable
    ''' creates them, IndexesExist requires all three, and GetResult selects the seek one. The
    ''' update suffix matches the QueryDef suffix, but the two names live in separate collections.
    ''' </summary>
    Private Const INDEX_NAME_SEEK As String = "_SEEK_RESULTS"
    Private Const INDEX_NAME_UPDATE As String = "_UPDATE_RESULTS"
    Private Const INDEX_NAME_SYMBOL_DELETE As String = "_DELETE_SYMBOL_RESULTS"

    'Properties
    Private moDBResults As Database
    ''' <summary>
    ''' Stored only so the ResultsPath property can report it; msStrategy is the source of every
    ''' table name the instance methods build.
    ''' </summary>
    Private msResultsPath As String
    Private msStrategy As String
    ''' <summary>
    ''' Created afresh by every Initialize call, so re-initializing an instance also discards
    ''' earlier cache contents.
    ''' </summary>
    Private moCache As CDataCache


    'STATIC METHODS
    Public Sub New()
        Dim sProcName As String

        sProcName = ""

    End Sub

    ''' <summary>
    ''' The parameterless constructor leaves moDBResults and moCache unset, so a COM client that
    ''' uses it must call Initialize before any other member.
    ''' </summary>
    Public Sub New(sResultsPath As String, sStrategy As String, oDBResults As Database)
        Me.New()
        Initialize(sResultsPath, sStrategy, oDBResults)
    End Sub

    ''' <summary>
    ''' Only drops the cache reference; the database passed to Initialize is not closed here and
    ''' remains the caller's to close.
    ''' </summary>
    Public Sub Dispose()
        '-----------------------------------------------------------------
        'Purpose:
        '    Releases class level resources usedby the class upon class shutdown.
        '-----------------------------------------------------------------

        Dim sErrStack As String = String.Empty

        ' This handler pattern recurs throughout the class: the Catch runs only when
        ' FilterNativeException returns True, which also fills sErrStack. Otherwise the exception
        ' propagates to the caller.
        Try
            moCache = Nothing
            GC.SuppressFinalize(Me)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Friend, so it is visible inside this assembly only; it returns the live cache object, not a
    ''' copy of it.
    ''' </summary>
    Friend ReadOnly Property Cache() As CDataCache
        Get
            Cache = moCache
        End Get
    End Property

    Public Sub ResetCache()

        Dim sErrStack As String = String.Empty

        Try
            moCache.Reset()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Must run before the other instance members, since they dereference moDBResults and moCache.
    ''' </summary>
    Public Sub Initialize(sResultsPath As String, sStrategy As String, oDBResults As Database)
        '-----------------------------------------------------------------
        'Purpose:
        '    Initializes settings needed for this class.
        '-----------------------------------------------------------------

        Dim sErrStack As String = String.Empty
        Dim sString As String

        Try
            moCache = New CDataCache(4000)
            moDBResults = oDBResults
            msResultsPath = sResultsPath
            msStrategy = sStrategy

            ' For example, strategy S yields "Results_" followed by whatever SafeTableName returns
            ' for S. The delete and lookup methods rebuild the same name.
            sString = RESULTS_PREFIX & SafeTableName(sStrategy)

            ' Refresh the TableDefs collection first so a table created since the collection was
            ' last read is seen by the existence check.
            moDBResults.TableDefs.Refresh()
            If Not DAOTableExists(moDBResults, sString) Then
                Call CreateResultsTable(sString)
            Else
                ' An existing table is accepted only if it has all three named indexes. Raising
                ' here jumps to the Catch, so SetupQueryDefs is skipped for that table.
                If Not IndexesExist(sString) Then
                    Err.Raise(-1, "CResultsMgr.Initialize", "Table: " & sString & " does not have valid indexes.")
                End If
            End If

            ' Runs for both new and existing tables, so the QueryDefs always match the current
            ' table name.
            Call SetupQueryDefs(sString)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack, False)
        End Try

    End Sub

    Public ReadOnly Property ResultsPath As String
        Get
            Dim sErrStack As String = String.Empty

            Try
                ResultsPath = msResultsPath
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Rows whose Symbol has no match in FocusList are removed. When FocusList is not already in
    ''' the results database, it is linked from sProfilePath for the duration of the delete.
    ''' </summary>
    Public Sub DeleteResultsNotInFL(sProfilePath As String, sResultsTable As String)
        '-----------------------------------------------------------------
        'Purpose:
        '    This method is only called from OmniData.DeleteResultsNotOnFocusList()
        '    Delete all Results for all symbols in the given results datafile (the currently selected
        '              results).
        '    The method is called after checking to see if the strategy's LastVotingProfileName is set
        '    to the correct current value.
        '
        '-----------------------------------------------------------------

        Dim sErrStack As String = String.Empty
        Dim sSQL As String
        Dim bResultsJustAdded As Boolean

        Try
            ' An empty argument falls back to the current strategy's table.
            If sResultsTable.Length = 0 Then    'in current code set, ResultsTable is always sent
                sResultsTable = RESULTS_PREFIX & SafeTableName(msStrategy)
            End If

            moDBResults.TableDefs.Refresh()
            ' With no results table there is nothing to prune, and nothing gets linked.
            If Not DAOTableExists(moDBResults, sResultsTable) Then Exit Sub
            If Not DAOTableExists(moDBResults, "FocusList") Then
                Call DAOCreateLinkedTable(moDBResults, "FocusList", "FocusList", sProfilePath)
                ' Marks that this call created the link, so only a link made here is removed
                ' afterwards. A FocusList table that already existed is used and left in place.
                bResultsJustAdded = True
            End If

            ' The LEFT JOIN leaves FocusList.Symbol NULL for unmatched rows. For example, with
            ' result rows for A and B and a FocusList holding only A, only B's rows are deleted.
            sSQL = "DELETE [" & sResultsTable & "].* " & _
                "FROM [" & sResultsTable & "] LEFT JOIN [FocusList] " & _
                "ON [" & sResultsTable & "].[Symbol] = [FocusList].[Symbol] " & _
                "WHERE [FocusList].[Symbol] IS NULL"

            ' The Finally removes the temporary link even if the delete fails, so the database is
            ' left with the tables it started with.
            Try
                moDBResults.Execute(sSQL)
            Finally
                If bResultsJustAdded Then
                    Call DAODeleteTable(moDBResults, "FocusList")
                End If
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Like DeleteResultsNotInFL, but the reference table is chosen by bStaticList, and rows are
    ''' also removed when they fail sKeepFilter.
    ''' </summary>
    Public Sub DeleteResultsByFilter(sProfilePath As String, sOmniDataDBPath As String, sResultsTable As String, sKeepFilter As String, bStaticList As Boolean)
        '-----------------------------------------------------------------
        'Purpose:
        '    Delete all results for all symbols in the given results if they are not in the filter.
        '
        '-----------------------------------------------------------------

        Dim sErrStack As String = String.Empty
        Dim sSQL As String
        Dim sDBOFullPath As String
        Dim sDBOTable As String
        Dim bResultsJustAdded As Boolean

        Try
            If sResultsTable.Length = 0 Then    'in current code set, ResultsTable is always sent
                sResultsTable = RESULTS_PREFIX & SafeTableName(msStrategy)
            End If

            moDBResults.TableDefs.Refresh()
            If Not DAOTableExists(moDBResults, sResultsTable) Then Exit Sub

            ' With bStaticList True, FocusList is linked from sProfilePath; with False, Symbols is
            ' linked from sOmniDataDBPath. IIf evaluates both arguments and returns Object, which
            ' Option Strict Off converts to String.
            sDBOFullPath = IIf(bStaticList, sProfilePath, sOmniDataDBPath)
            sDBOTable = IIf(bStaticList, "FocusList", "Symbols")

            If Not DAOTableExists(moDBResults, sDBOTable) Then
                Call DAOCreateLinkedTable(moDBResults, sDBOTable, sDBOTable, sDBOFullPath)
                bResultsJustAdded = True
            End If

            ' A row survives only if its symbol is in the reference table and sKeepFilter is true
            ' for it. sKeepFilter is inserted verbatim, so it must be a valid Jet expression over
            ' the joined tables' columns.
            sSQL = "DELETE [" & sResultsTable & "].* " & _
                "FROM [" & sResultsTable & "] LEFT JOIN [" & sDBOTable & "] ON [" & sResultsTable & "].[Symbol] = [" & sDBOTable & "].[Symbol] " & _
                "WHERE NOT (" & sKeepFilter & ") OR [" & sDBOTable & "].[Symbol] IS NULL"

            Try
                moDBResults.Execute(sSQL)
            Finally
                If bResultsJustAdded Then
                    Call DAODeleteTable(moDBResults, sDBOTable)
                End If
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Always targets the current strategy's table, unlike the pruning methods that accept a table
    ''' name.
    ''' </summary>
    Public Sub DeleteSymbolResults(sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType)
        '-----------------------------------------------------------------
        'Purpose:
        '    Delete Results for a Symbol, given the results datafile (the currently selected
        '              results table).
        '-----------------------------------------------------------------

        Dim sErrStack As String = String.Empty
        Dim sSQL As String
        Dim sResultsTable As String

        Try
            sResultsTable = RESULTS_PREFIX & SafeTableName(msStrategy)

            ' The WHERE columns match the symbol delete index. The text values pass through
            ' SQLFixup before being quoted, and SymbolType is written as a bare integer.
            sSQL = "DELETE FROM [" & sResultsTable & "] " _
                & "WHERE [Symbol]='" & SQLFixup(sSymbol) & "' " _
                & "AND [Country]='" & SQLFixup(sCountry) & "' " _
                & "AND [Exchange]='" & SQLFixup(sExchange) & "' " _
                & "AND [SymbolType]=" & CInt(nSymbolType)

            moDBResults.Execute(sSQL)
            ' The cache is cleared after rows are removed, as ResetCache and the private
            ' DeleteAllResults also do.
            moCache.Reset()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack, False)
        End Try

    End Sub

    '------------------------------------------------------------------------
    Public Shared Sub DeleteAllResults(sResultsPath As String, sStrategy As String)
        '--------------------------------------------------------------------
        'PUpose:    Deletes all resultsd from a given results file
        '

        Dim sErrStack As String = String.Empty
        Dim sSql As String
        Dim sResultTable As String
        Dim dbResults As Database

        Try
            ' Shared, so it needs no initialized instance. It opens its own connection through
            ' goDBEngine and touches no instance's cache.
            sResultTable = RESULTS_PREFIX & SafeTableName(sStrategy)

            dbResults = goDBEngine.OpenDatabase(sResultsPath)

            Try
                If DAOTableExists(dbResults, sResultTable) Then
                    sSql = "DROP TABLE [" & sResultTable & "]"
                    dbResults.Execute(sSql)
                End If
            Finally
                ' Closing in Finally releases the connection even when the DROP fails.
                dbResults.Close()
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack, False)
        End Try
    End Sub

    '------------------------------------------------------------------------
    Private Sub DeleteAllResults()
        ' The instance variant works on moDBResults and has no handler of its own, so errors reach
        ' its caller.
        Dim sSql As String
        Dim sResultTable As String

        sResultTable = RESULTS_PREFIX & SafeTableName(msStrategy)

        If DAOTableExists(moDBResults, sResultTable) Then
            sSql = "DROP TABLE [" & sResultTable & "]"
            moDBResults.Execute(sSql)
        End If

        moCache.Reset()


    End Sub


    ''' <summary>
    ''' Only called from Initialize when the table is missing. Creates the table, then the three
    ''' indexes that IndexesExist later checks for.
    ''' </summary>
    Private Sub CreateResultsTable(sTableName As String)

        Dim sSql As String

        'Do not add any data fields for a tech indicator/candlestick
        sSql = "CREATE TABLE [" & sTableName & "] " & _
        "([UniqueID]         TEXT(255) NOT NULL, " & _
        "[Symbol]            TEXT(255) NOT NULL, " & _
        "[Country]           TEXT(255) NOT NULL, " & _
        "[Exchange]          TEXT(255) NOT NULL, " & _
        "[SymbolType]        INT NOT NULL, " & _
        "[Periodicity]       INT NOT NULL, " & _
        "[Compression]       INT NOT NULL, " & _
        "[Date]              DATE, " & _
        "[Item]              TEXT(255) NOT NULL, " & _
        "[ItemNr]            INT NOT NULL, " & _
        "[DataSingle]        SINGLE, " & _
        "[DataDate]          DATE, " & _
        "[DataBlob]          IMAGE, " & _
        "Primary Key ([UniqueID], [Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression], [Date], [Item], [ItemNr]))"

        ' The primary key spans all ten identity columns, so one row exists per UniqueID, symbol,
        ' periodicity, compression, date, item and item number.
        moDBResults.Execute(sSql)

        ' The seek index repeats the primary key columns in the same order; GetResult sets it as
        ' the recordset's Index.
        sSql = "Create Index [" & sTableName & INDEX_NAME_SEEK & "] " & _
               "ON [" & sTableName & "] " & _
               "([UniqueID], [Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression], [Date], [Item], [ItemNr]);"

        moDBResults.Execute(sSql)

        ' Leads with the bar and item columns, without the symbol identity columns.
        sSql = "Create Index [" & sTableName & INDEX_NAME_UPDATE & "] " & _
               "ON [" & sTableName & "] " & _
               "([Periodicity], [Compression], [Date], [Item], [ItemNr]);"
        moDBResults.Execute(sSql)

        ' Same four columns that DeleteSymbolResults filters on.
        sSql = "Create Index [" & sTableName & INDEX_NAME_SYMBOL_DELETE & "] " & _
               "ON [" & sTableName & "] " & _
               "([Symbol], [Country], [Exchange], [SymbolType]);"
        moDBResults.Execute(sSql)

    End Sub

    '------------------------------------------------------------------------------------_
    Public Function GetResult(sUniqueID As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As CVotingResultBase
        '-------------------------------------------------------------------------------_
        'Virtual:   False
        'Purpose:   Loads the result for the Voting Result given the unique name, symbol, exchange and
        '             symboltype.
        '
        '--------------------------------------------------------------------------------

        Dim sErrStack As String = String.Empty

        Try
            Dim rs As Recordset = Nothing
            Dim sResultTable As String

            sResultTable = RESULTS_PREFIX & SafeTableName(msStrategy)

            Try
                rs = moDBResults.OpenRecordset(sResultTable, RecordsetTypeEnum.dbOpenTable)
                rs.Index = sResultTable & INDEX_NAME_SEEK
            Catch ex As Exception

            End Try

            GetResult = New CResult(Me, sUniqueID, sSymbol, sCountry, sExchange, nSymbolType, sResultTable, rs)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrStack)
            '(WARN) This is the method that we want to know if an error occurred in GetResult
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack, False)
        End Try

    End Function

    ''' <summary>
    ''' The comparisons ignore case. A table whose only matching index is the seek index reaches a
    ''' count of 1 and returns False, so Initialize rejects it.
    ''' </summary>
    Private Function IndexesExist(sTableName As String) As Boolean
        '-------------------------------------------------------------------------------_
        'Virtual:   False
        'Purpose:   Returns True if the seek, update and symbol delete indexes exist on the table.
        '
        '--------------------------------------------------------------------------------

        Dim nIndex As Integer
        Dim nCount As Integer

        ' The loop stops early once all three names have been found; names are unique within a
        ' table, so the count cannot pass 3.
        For nIndex = 0 To moDBResults.TableDefs(sTableName).Indexes.Count - 1
            If StrComp(moDBResults.TableDefs(sTableName).Indexes(nIndex).Name, sTableName & INDEX_NAME_SEEK, CompareMethod.Text) = 0 Or _
                    StrComp(moDBResults.TableDefs(sTableName).Indexes(nIndex).Name, sTableName & INDEX_NAME_UPDATE, CompareMethod.Text) = 0 Or _
                    StrComp(moDBResults.TableDefs(sTableName).Indexes(nIndex).Name, sTableName & INDEX_NAME_SYMBOL_DELETE, CompareMethod.Text) = 0 Then
                nCount = nCount + 1
            End If
            If nCount = 3 Then
                Exit For
            End If
        Next

        If nCount = 3 Then
            IndexesExist = True
        Else
            IndexesExist = False
        End If


    End Function

    ''' <summary>
    ''' Errors jump to ErrHandler, which logs and then leaves the sub without raising. Initialize
    ''' therefore still completes, possibly with some QueryDefs missing.
    ''' </summary>
    Private Sub SetupQueryDefs(sTableName As String)
        '----------------------------------------------------------------------------------------,
        'Purpose:  This method sets up the Insert / update / wipe out the querydefs.
        '                    Use Seek instead of Query
        '-----------------------------------------------------------------------------------------
        Dim sUpdate As String
        Dim sInsert As String
        Dim sDeleteAllRow As String
        Dim sDeleteItemsRow As String
        Dim lIndex As Integer = 0

        On Error GoTo ErrHandler

        ' nCode records the last step reached so that ErrHandler's log shows where the failure
        ' happened.
        Dim nCode As Integer = 1

        ' The index advances only when nothing is deleted, because a deletion shifts later
        ' QueryDefs down. For example, with A, Results_T_UPDATE_RESULTS and B, A moves the index
        ' to 1, the UPDATE one is deleted, and B, now at 1, is checked next.
        While lIndex < moDBResults.QueryDefs.Count
            If StrComp(moDBResults.QueryDefs(lIndex).Name, sTableName & QUERYDEF_UPDATE_NAME, CompareMethod.Text) = 0 Or _
                    StrComp(moDBResults.QueryDefs(lIndex).Name, sTableName & QUERYDEF_INSERT_NAME, CompareMethod.Text) = 0 Or _
                    StrComp(moDBResults.QueryDefs(lIndex).Name, sTableName & QUERYDEF_DELETE_ALL_NAME, CompareMethod.Text) = 0 Or _
                    StrComp(moDBResults.QueryDefs(lIndex).Name, sTableName & QUERYDEF_DELETE_ITEM_NAME, CompareMethod.Text) = 0 Then
                moDBResults.QueryDefs.Delete(moDBResults.QueryDefs(lIndex).Name)
            Else
                lIndex += 1
            End If
        End While
        nCode = 2
        ' All four statements declare typed parameters, so callers set values through the
        ' QueryDef's Parameters rather than building SQL text.
        sUpdate = "Parameters [parUniqueID] Text, [parSymbol] Text, [parCountry] Text, [parExchange] Text, [parSymbolType] Int, [parPeriodicity] Int, [parCompression] Int, [parDate] Date, [parItem] Text, [parItemNr] Int, [parData] Single; Update [" & sTableName & "] Set [DataSingle] = [parData] Where [UniqueID] = [parUniqueID] And [Symbol] = [parSymbol] AND [Country] = [parCountry] AND [Exchange] = [parExchange] AND [SymbolType] = [parSymbolType] AND [Periodicity] = [parPeriodicity] AND [Compression] = [parCompression] AND [Date] = [parDate] AND [Item] = [parItem] AND [ItemNr] = [parItemNr];"
        nCode = 3
        ' Inserts only DataSingle; DataDate and DataBlob are left NULL.
        sInsert = "Parameters [parUniqueID] Text, [parSymbol] Text, [parCountry] Text, [parExchange] Text, [parSymbolType] Int, [parPeriodicity] Int, [parCompression] Int, [parDate] Date, [parItem] Text, [parItemNr] Int, [parData] Single; Insert Into [" & sTableName & "] ([UniqueID], [Symbol], [Country], [Exchange], [SymbolType], [Periodicity], [Compression], [Date], [Item], [ItemNr], [DataSingle]) Values([parUniqueID], [parSymbol], [parCountry], [parExchange], [parSymbolType], [parPeriodicity], [parCompression], [parDate], [parItem], [parItemNr], [parData]);"
        nCode = 4
        ' Removes every row for one UniqueID and symbol identity, across all periodicities, dates
        ' and items.
        sDeleteAllRow = "Parameters [parUniqueID] Text, [parSymbol] Text, [parCountry] Text, [parExchange] Text, [parSymbolType] Int; Delete From [" & sTableName & "] Where [UniqueID] = [parUniqueID] And [Symbol] = [parSymbol] AND [Country] = [parCountry] AND [Exchange] = [parExchange] AND [SymbolType] = [parSymbolType];"
        nCode = 5
        ' Periodicity, Compression and Date are declared, but the WHERE clause matches only on
        ' UniqueID, the symbol identity and Item.
        sDeleteItemsRow = "Parameters [parUniqueID] Text, [parSymbol] Text, [parCountry] Text, [parExchange] Text, [parSymbolType] Int, [parPeriodicity] Int, [parCompression] Int, [parDate] Date, [parItem] Text; Delete From [" & sTableName & "] Where [UniqueID] = [parUniqueID] And [Symbol] = [parSymbol] AND [Country] = [parCountry] AND [Exchange] = [parExchange] AND [SymbolType] = [parSymbolType] AND [Item] = [parItem];"
        nCode = 6
        moDBResults.CreateQueryDef(sTableName & QUERYDEF_UPDATE_NAME, sUpdate)
        nCode = 7
        moDBResults.CreateQueryDef(sTableName & QUERYDEF_INSERT_NAME, sInsert)
        nCode = 8
        moDBResults.CreateQueryDef(sTableName & QUERYDEF_DELETE_ALL_NAME, sDeleteAllRow)
        nCode = 9
        moDBResults.CreateQueryDef(sTableName & QUERYDEF_DELETE_ITEM_NAME, sDeleteItemsRow)
        nCode = 10
        Exit Sub
ErrHandler:
        Log("CResultsMgr SetUpQueryDefs" & nCode)
        Log("CResultsMgr SetUpQueryDefs sTableName" & sTableName)
        ' The guard avoids indexing past the end when the failure happened after the loop had
        ' finished.
        If lIndex < moDBResults.QueryDefs.Count Then Log("CResultsMgr SetUpQueryDefs QueryDef Name" & moDBResults.QueryDefs(lIndex).Name)
        Log("CResultsMgr SetUpQueryDefs " & moDBResults.Name)
        Log("CResultsMgr SetUpQueryDefs " & lIndex)


    End Sub

    '----------------------------------------------------------------------------------------------
    Friend ReadOnly Property Item(sName As String) As QueryDef
        '----------------------------------------------------------------------------------------------
        Get
            ' Looks up a QueryDef by its full name, which is the table name plus one of the
            ' QUERYDEF suffixes. Callers get the live QueryDef from moDBResults.
            Item = moDBResults.QueryDefs(sName)
        End Get
    End Property

    '------------------------------------------------------------------------
    Public Shared Sub StringToBinary(sString As String, oBin As System.IO.BinaryWriter)
        '--------------------------------------------------------------------
        Dim sErrStack As String = String.Empty

        Try
            If sString Is Nothing Then
                sString = ""
            End If

            ' Writes a single length byte, then the characters, so the length must be 0 to 255,
            ' since CByte throws for larger values. "ABC" becomes byte 3 followed by its three
            ' characters, and Nothing is written as a lone 0.
            oBin.Write(CByte(sString.Length))
            oBin.Write(sString.ToCharArray())

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack, False)
        End Try

    End Sub

    '------------------------------------------------------------------------
    Public Shared Function StringFromBinary(oBin As System.IO.BinaryReader) As String
        '--------------------------------------------------------------------
        Dim sErrStack As String = String.Empty
        Dim byteL As Byte

        Try
            byteL = oBin.ReadByte()
            ' Pairs with StringToBinary: it reads the length byte and then that many characters.
            ' Both sides must use the same encoding for the character counts to line up.
            StringFromBinary = New String(oBin.ReadChars(byteL))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErrStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrStack, False)
        End Try

    End Function

End Class
