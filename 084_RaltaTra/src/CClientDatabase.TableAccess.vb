' Keeps an in-memory copy of the Symbols table, keyed on Symbol, and serves most lookups from it
' through FindSymbolRow, which waits for any deferred load and reloads the copy after a release.
' Writes go straight to the database through positional parameter commands built by NewCommand.
' Most writers then reload the copy when asked or when one is already loaded, so the copy follows
' the database. Side tables for file requests, corrupted caches and downloaded symbols are created
' on first write by EnsureTable, and are read as empty while they do not exist. Fundamentals
' lookups read a symbol's rows oldest first and take, for each requested date, the latest row
' dated on or before it, and update files are rejected when their version is newer than the one
' this class accepts.
Option Strict Off
Option Explicit On

Imports System.Data.Common
Imports System.Globalization
Imports System.Threading
Imports EldeLin
Imports OSUtility
Imports OSUtility.modDBUtils

' The rest of the symbols database: loading the symbol table, the per-symbol history and symbol information, the file
' requests and corrupted-cache records the batch download keeps, the symbols it downloaded, the fundamentals history,
' and the update files (database definition, SQL commands, table data) it applies.
Partial Public Class CClientDatabase

    ''' <summary>
    ''' Lock the history update thread holds between BeginThreadUpdate and EndThreadUpdate; being
    ''' ReadOnly, the object that is locked is never swapped while a thread holds it.
    ''' </summary>
    Private ReadOnly moThreadUpdateLock As New Object

    ''' <summary>
    ''' The names of the three side tables, which EnsureTable creates on first write and which
    ''' readers treat as empty while absent.
    ''' </summary>
    Private Const FILE_REQUESTS_TABLE As String = "FileRequests"
    Private Const CORRUPTED_TABLE As String = "CorruptedSymbols"
    Private Const DOWNLOADED_TABLE As String = "DownloadedSymbols"

#Region "Symbol table"
    ''' <summary>Reads the database version (DBInfo) and the OmniScan version ([OSVersion], when the table is there).</summary>
    Private Sub CheckVersion()
        ' The version stored in the ini wins, and moVersion_1 is the fallback text; New Version
        ' throws when the stored text is not a dotted version.
        moDBVersion = New Version(CStr(moIni.LoadData("DBInfo", "Version", moVersion_1.ToString())))
        ' Set to the default before the table check, so databases without an OSVersion table
        ' report moOSVersion_1.
        moOSVersion = moOSVersion_1
        If moDB.TableExists("OSVersion") Then
            Dim oVal As Object = moDB.ExecuteScalar("SELECT [Number] FROM [OSVersion]")
            ' DBNull (a null Number) and Nothing (no row at all) both keep the default.
            If Not IsDBNull(oVal) AndAlso oVal IsNot Nothing Then moOSVersion = New Version(CStr(oVal))
        End If
    End Sub

    ''' <summary>Loads the symbol table into memory (with bDatabases, reopens the databases first).</summary>
    Public Sub OpenObjects(ByVal bDatabases As Boolean)
        If bDatabases Then OpenDatabases()
        ' ReleaseObjects sets this flag back to True.
        mbObjectsReleased = False
        ' When mbSymbols is off or the table is missing, mdtSymbols keeps whatever it held,
        ' possibly Nothing, and FindSymbolRow then finds nothing.
        If mbSymbols AndAlso moDB.TableExists("Symbols") Then
            Dim dtSymbols As DataTable = moDB.GetDataTable("SELECT * FROM [Symbols]", "Symbols")
            ' The primary key is what lets Rows.Find in FindSymbolRow look up by symbol; setting
            ' it throws if the database holds the same symbol twice.
            dtSymbols.PrimaryKey = New DataColumn() {dtSymbols.Columns("Symbol")}
            ' The field is replaced in one step only after the new table is filled, so readers see
            ' either the old copy or the complete new one.
            mdtSymbols = dtSymbols
        End If
    End Sub

    ''' <summary>Lets the symbol table go (with bDatabases, closes the databases too).</summary>
    Public Sub ReleaseObjects(ByVal bDatabases As Boolean)
        ' Set before the wait so the released state is visible while a deferred load finishes.
        mbObjectsReleased = True
        ' Waiting first keeps the table from being disposed while a deferred load is still filling
        ' it.
        WaitOpenObjectsFinished()
        If bDatabases Then
            CloseDatabases(False)
        ElseIf mdtSymbols IsNot Nothing Then
            ' The copy is disposed here only when the databases stay open; CheckSymbolObjects
            ' reloads it on the next lookup.
            mdtSymbols.Dispose()
            mdtSymbols = Nothing
        End If
    End Sub

    ''' <summary>Waits while a deferred load of the symbol table runs.</summary>
    Private Sub WaitOpenObjectsFinished()
        ' Polls every 10 ms with no timeout, and returns at once when mbDeferLoadDone is already
        ' True.
        Do While Not mbDeferLoadDone
            Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>Makes sure the symbol table is loaded (after a release).</summary>
    Private Function CheckSymbolObjects() As Boolean
        WaitOpenObjectsFinished()
        ' Lazily reloads after ReleaseObjects(False) left the field at Nothing.
        If mdtSymbols Is Nothing Then OpenObjects(False)
        ' False when the table still could not be loaded, for example with mbSymbols off or no
        ' Symbols table.
        Return mdtSymbols IsNot Nothing
    End Function

    ''' <summary>Reloads the symbol table from the database.</summary>
    Public Sub Refresh(ByVal bSymbols As Boolean)
        ' With bSymbols False and no copy loaded nothing happens, and the next lookup loads the
        ' table through CheckSymbolObjects.
        If bSymbols OrElse mdtSymbols IsNot Nothing Then OpenObjects(False)
    End Sub

    Private Function FindSymbolRow(ByVal sSymbol As String) As DataRow
        CheckSymbolObjects()
        If mdtSymbols Is Nothing Then Return Nothing
        ' Nothing when the symbol has no row.
        Return mdtSymbols.Rows.Find(sSymbol)
    End Function

    Public Function Contains(ByVal sSymbol As String) As Boolean
        Return FindSymbolRow(sSymbol) IsNot Nothing
    End Function

    ''' <summary>Adds the symbol to the Symbols table when it is not there (an active symbol of this database's type).</summary>
    Public Function CheckAddSymbol(ByVal tSymbol As TypeSymbol, ByVal bRefresh As Boolean, ByVal nClass As Integer) As Boolean
        ' An existing symbol returns False without touching the database, so True means a row was
        ' inserted.
        If Contains(tSymbol.sSymbol) Then Return False
        ' Values follow the order of the ? marks: a null country becomes msCountry, a null
        ' exchange becomes "", and a null name becomes the symbol itself; Type is this database's
        ' mnType, not tSymbol.nType.
        Using oCmd As DbCommand = NewCommand("INSERT INTO [Symbols] ([Symbol], [Country], [Type], [Exchange], [Name], [Status]) VALUES (?, ?, ?, ?, ?, 'A')", _
                                              tSymbol.sSymbol, If(tSymbol.sCountry, msCountry), CShort(mnType), If(tSymbol.sExchange, ""), If(tSymbol.sName, tSymbol.sSymbol))
            oCmd.ExecuteNonQuery()
        End Using
        ' For example, with a loaded copy and bRefresh False, the table is still reloaded so
        ' Contains sees the new symbol.
        If bRefresh OrElse mdtSymbols IsNot Nothing Then OpenObjects(False)
        Return True
    End Function

    Public Sub DeleteSymbol(ByVal tSymbol As TypeSymbol)
        ' The database row goes first; if the copy had been released, FindSymbolRow reloads it
        ' after the delete, finds no row and leaves it alone.
        Using oCmd As DbCommand = NewCommand("DELETE FROM [Symbols] WHERE [Symbol]=?", tSymbol.sSymbol)
            oCmd.ExecuteNonQuery()
        End Using
        Dim oRow As DataRow = FindSymbolRow(tSymbol.sSymbol)
        If oRow IsNot Nothing Then mdtSymbols.Rows.Remove(oRow)
    End Sub

    ''' <summary>A command on the symbols database with its values as parameters (in order of the "?" marks).</summary>
    Private Function NewCommand(ByVal sSQL As String, ByVal ParamArray aoValues() As Object) As DbCommand
        ' The command runs on moDB's connection, and its parameters are unnamed, so they bind by
        ' position to the ? marks.
        Dim oCmd As DbCommand = moDB.Connection.CreateCommand()
        oCmd.CommandText = sSQL
        For Each oValue As Object In aoValues
            Dim oParam As DbParameter = oCmd.CreateParameter()
            ' Nothing is stored as DBNull, so an absent value becomes Null in the column.
            oParam.Value = If(oValue, DBNull.Value)
            oCmd.Parameters.Add(oParam)
        Next
        Return oCmd
    End Function

    Private Sub EnsureTable(ByVal sTable As String, ByVal sColumns As String)
        ' Creates the table only when missing, so existing data and columns are kept.
        If Not moDB.TableExists(sTable) Then moDB.ExecuteNonQuery("CREATE TABLE [" & sTable & "] (" & sColumns & ")")
    End Sub
#End Region

#Region "Symbol information"
    ''' <summary>The symbol's row as TypeHistoryInfo (from the loaded table).</summary>
    Public Function GetSymbolInfo(ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
        ' Served from the loaded copy, so writes made since the last reload that skipped
        ' OpenObjects are not seen here.
        Dim oRow As DataRow = FindSymbolRow(sSymbol)
        If oRow Is Nothing Then Return False
        tInfo = HistoryInfoFromRow(oRow)
        Return True
    End Function

    ''' <summary>As GetSymbolInfo, read from the database itself.</summary>
    Public Function GetSymbolInfoDirect(ByVal sSymbol As String, ByRef tInfo As TypeHistoryInfo) As Boolean
        Using oCmd As DbCommand = NewCommand("SELECT * FROM [Symbols] WHERE [Symbol]=?", sSymbol)
            Dim dtRow As New DataTable
            Using oReader As DbDataReader = oCmd.ExecuteReader()
                dtRow.Load(oReader)
            End Using
            ' False when the database has no row for the symbol.
            If dtRow.Rows.Count = 0 Then Return False
            tInfo = HistoryInfoFromRow(dtRow.Rows(0))
            Return True
        End Using
    End Function

    Private Function HistoryInfoFromRow(ByVal oRow As DataRow) As TypeHistoryInfo
        Dim tInfo As TypeHistoryInfo
        Dim oColumns As DataColumnCollection = oRow.Table.Columns
        ' Symbol must not be Null; every other column falls back to a default through
        ' ScreenForNull.
        tInfo.tSymbol.sSymbol = CStr(oRow("Symbol"))
        tInfo.tSymbol.sCountry = CStr(ScreenForNull(oRow("Country"), msCountry))
        tInfo.tSymbol.nType = CInt(ScreenForNull(oRow("Type"), CInt(mnType)))
        tInfo.tSymbol.sExchange = CStr(ScreenForNull(oRow("Exchange"), ""))
        ' Columns the table lacks leave their fields at the structure's defaults, while Null dates
        ' read as 1/1/1900 and Null prices as 0.
        If oColumns.Contains("Name") Then tInfo.tSymbol.sName = CStr(ScreenForNull(oRow("Name"), ""))
        If oColumns.Contains("StartDate") Then tInfo.dStartDate = CDate(ScreenForNull(oRow("StartDate"), #1/1/1900#))
        If oColumns.Contains("EndDate") Then tInfo.dEndDate = CDate(ScreenForNull(oRow("EndDate"), #1/1/1900#))
        If oColumns.Contains("Open") Then tInfo.tLastBar.fOpen = CSng(ScreenForNull(oRow("Open"), 0))
        If oColumns.Contains("High") Then tInfo.tLastBar.fHigh = CSng(ScreenForNull(oRow("High"), 0))
        If oColumns.Contains("Low") Then tInfo.tLastBar.fLow = CSng(ScreenForNull(oRow("Low"), 0))
        If oColumns.Contains("Close") Then tInfo.tLastBar.fClose = CSng(ScreenForNull(oRow("Close"), 0))
        If oColumns.Contains("Volume") Then tInfo.tLastBar.fVolume = CSng(ScreenForNull(oRow("Volume"), 0))
        If oColumns.Contains("PrevClose") Then tInfo.fPrevClose = CSng(ScreenForNull(oRow("PrevClose"), 0))
        Return tInfo
    End Function

    ''' <summary>Writes the symbol's dates and last bar into its row (the columns the table holds).</summary>
    Public Function SetHistoryInfo(ByVal sSymbol As String, ByVal tInfo As TypeHistoryInfo, ByVal bRefresh As Boolean) As Boolean
        ' Builds the SET list only from columns the Symbols table holds, collecting the values in
        ' the same order as their ? marks.
        Dim aoValues As New List(Of Object)
        Dim sSet As String = ""
        For Each oPair As KeyValuePair(Of String, Object) In New KeyValuePair(Of String, Object)() { _
                New KeyValuePair(Of String, Object)("StartDate", tInfo.dStartDate), New KeyValuePair(Of String, Object)("EndDate", tInfo.dEndDate), _
                New KeyValuePair(Of String, Object)("Open", tInfo.tLastBar.fOpen), New KeyValuePair(Of String, Object)("High", tInfo.tLastBar.fHigh), _
                New KeyValuePair(Of String, Object)("Low", tInfo.tLastBar.fLow), New KeyValuePair(Of String, Object)("Close", tInfo.tLastBar.fClose), _
                New KeyValuePair(Of String, Object)("Volume", tInfo.tLastBar.fVolume), New KeyValuePair(Of String, Object)("PrevClose", tInfo.fPrevClose)}
            ' FieldExists is asked once for each of the eight candidate columns.
            If Not moDB.FieldExists("Symbols", oPair.Key) Then Continue For
            ' A start date on or before 1/1/1900 (the Null default) is skipped so it cannot
            ' overwrite a stored start date; EndDate has no such check.
            If oPair.Key = "StartDate" AndAlso tInfo.dStartDate <= #1/1/1900# Then Continue For
            ' For example, a table with StartDate, EndDate and Close only, and dStartDate of
            ' 1/1/1900, gives "[EndDate]=?, [Close]=?" with the values EndDate and Close.
            sSet &= If(sSet.Length > 0, ", ", "") & "[" & oPair.Key & "]=?"
            aoValues.Add(oPair.Value)
        Next
        ' False with no query when none of the columns exist.
        If sSet.Length = 0 Then Return False
        ' The symbol goes last because the WHERE ? comes after every SET mark.
        aoValues.Add(sSymbol)
        Dim nRows As Integer
        Using oCmd As DbCommand = NewCommand("UPDATE [Symbols] SET " & sSet & " WHERE [Symbol]=?", aoValues.ToArray())
            nRows = oCmd.ExecuteNonQuery()
        End Using
        If bRefresh OrElse mdtSymbols IsNot Nothing Then OpenObjects(False)
        ' True only when a row with that symbol was updated.
        Return nRows > 0
    End Function

    ''' <summary>
    ''' Reads the first nNumSymbols entries of both arrays; each single call still reloads the copy
    ''' when one is loaded.
    ''' </summary>
    Public Sub SetHistoryInfo(ByVal asSymbols() As String, ByVal nNumSymbols As Integer, ByVal atInfo() As TypeHistoryInfo)
        For i As Integer = 0 To nNumSymbols - 1
            SetHistoryInfo(asSymbols(i), atInfo(i), False)
        Next
    End Sub

    Public Sub SetSymbolInfo(ByVal sSymbol As String, ByVal tInfo As TypeHistoryInfo, ByVal bRefresh As Boolean)
        ' Same as SetHistoryInfo; the symbol's identity columns are not written.
        SetHistoryInfo(sSymbol, tInfo, bRefresh)
    End Sub

    Public Sub SetSymbolInfo(ByVal asSymbols() As String, ByVal nNumSymbols As Integer, ByVal atInfo() As TypeHistoryInfo)
        SetHistoryInfo(asSymbols, nNumSymbols, atInfo)
    End Sub

    Public Sub SetHistoryStartDate(ByVal sSymbol As String, ByVal dStartDate As Date, ByVal bRefresh As Boolean)
        ' Writes the date as given, even one on or before 1/1/1900, which SetHistoryInfo would
        ' skip.
        Using oCmd As DbCommand = NewCommand("UPDATE [Symbols] SET [StartDate]=? WHERE [Symbol]=?", dStartDate, sSymbol)
            oCmd.ExecuteNonQuery()
        End Using
        ' Unlike the other writers, a loaded copy is reloaded only when bRefresh is True, so it
        ' can hold the old start date.
        If bRefresh Then OpenObjects(False)
    End Sub

    ''' <summary>A numeric column of the symbol's row.</summary>
    Public Function GetFieldDouble(ByVal tSymbol As TypeSymbol, ByVal sField As String, ByRef dValue As Double) As Boolean
        Dim oRow As DataRow = FindSymbolRow(tSymbol.sSymbol)
        ' False when the symbol is missing, the column does not exist, or the value is Null.
        If oRow Is Nothing OrElse Not oRow.Table.Columns.Contains(sField) OrElse IsDBNull(oRow(sField)) Then Return False
        ' Invariant culture, so a value stored as text converts the same way on any locale.
        dValue = Convert.ToDouble(oRow(sField), CultureInfo.InvariantCulture)
        Return True
    End Function
#End Region

#Region "Thread update"
    ''' <summary>The history update thread holds the database while it writes.</summary>
    Public Sub BeginThreadUpdate()
        ' Blocks until the lock is free; Monitor is reentrant, so the holding thread may enter
        ' again, and every Enter needs its own EndThreadUpdate.
        Monitor.Enter(moThreadUpdateLock)
    End Sub

    Public Sub EndThreadUpdate()
        ' Releases only on a thread that holds the lock; on any other thread the call does nothing
        ' instead of throwing SynchronizationLockException.
        If Monitor.IsEntered(moThreadUpdateLock) Then Monitor.Exit(moThreadUpdateLock)
    End Sub
#End Region

#Region "Downloaded symbols"
    Public Sub AddDownloadedSymbol(ByVal sSymbol As String, ByVal dFirstDownloaded As Date, ByVal dLastDownloaded As Date)
        EnsureTable(DOWNLOADED_TABLE, "[Symbol] TEXT(50), [FirstDownloaded] DATETIME, [LastDownloaded] DATETIME")
        Dim nRows As Integer
        ' Updating first keeps the FirstDownloaded of an existing row; only LastDownloaded moves.
        Using oCmd As DbCommand = NewCommand("UPDATE [" & DOWNLOADED_TABLE & "] SET [LastDownloaded]=? WHERE [Symbol]=?", dLastDownloaded, sSymbol)
            nRows = oCmd.ExecuteNonQuery()
        End Using
        ' The insert runs only when no row matched, so through this method each symbol has one
        ' row.
        If nRows = 0 Then
            Using oCmd As DbCommand = NewCommand("INSERT INTO [" & DOWNLOADED_TABLE & "] ([Symbol], [FirstDownloaded], [LastDownloaded]) VALUES (?, ?, ?)", sSymbol, dFirstDownloaded, dLastDownloaded)
                oCmd.ExecuteNonQuery()
            End Using
        End If
    End Sub

    Public Function SymbolDownloaded(ByVal sSymbol As String) As Boolean
        ' A missing table means no symbol has been downloaded.
        If Not moDB.TableExists(DOWNLOADED_TABLE) Then Return False
        Using oCmd As DbCommand = NewCommand("SELECT COUNT(*) FROM [" & DOWNLOADED_TABLE & "] WHERE [Symbol]=?", sSymbol)
            Return CInt(oCmd.ExecuteScalar()) > 0
        End Using
    End Function
#End Region

#Region "File requests"
    ''' <summary>Records that a file must be downloaded again (for a symbol's history: its file name), and why.</summary>
    Public Sub AddFileRequest(ByVal nFileType As enuFileType, ByVal sFileName As String, ByVal sReason As String)
        ' For example, a file name of ABC.csv is recorded with the symbol ABC, which
        ' DeleteFileRequest matches on.
        Dim sSymbol As String = Path.GetFileNameWithoutExtension(sFileName)
        EnsureTable(FILE_REQUESTS_TABLE, "[DateRecorded] DATETIME, [FileName] TEXT(255), [FileType] INTEGER, [Reason] TEXT(255), [Symbol] TEXT(50)")
        ' Removes any earlier request for the same file and type, so the newest reason and time
        ' replace it.
        Using oCmd As DbCommand = NewCommand("DELETE FROM [" & FILE_REQUESTS_TABLE & "] WHERE [FileName]=? AND [FileType]=?", sFileName, CInt(nFileType))
            oCmd.ExecuteNonQuery()
        End Using
        Using oCmd As DbCommand = NewCommand("INSERT INTO [" & FILE_REQUESTS_TABLE & "] ([DateRecorded], [FileName], [FileType], [Reason], [Symbol]) VALUES (?, ?, ?, ?, ?)", _
                                              Now, sFileName, CInt(nFileType), sReason, sSymbol)
            oCmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function GetFileRequests(ByRef adDateRecorded() As Date, ByRef asFileNames() As String, ByRef anFileTypes() As enuFileType, ByRef asReasons() As String) As Integer
        ' Nothing means all file types, oldest first.
        Dim dtRows As DataTable = ReadFileRequests(Nothing)
        Dim nNum As Integer = dtRows.Rows.Count
        ' With no rows, ReDim(-1) yields empty arrays rather than Nothing.
        ReDim adDateRecorded(nNum - 1) : ReDim asFileNames(nNum - 1) : ReDim anFileTypes(nNum - 1) : ReDim asReasons(nNum - 1)
        For i As Integer = 0 To nNum - 1
            adDateRecorded(i) = CDate(dtRows.Rows(i)("DateRecorded"))
            asFileNames(i) = CStr(dtRows.Rows(i)("FileName"))
            anFileTypes(i) = CType(CInt(dtRows.Rows(i)("FileType")), enuFileType)
            ' A Null reason comes back as "".
            asReasons(i) = CStr(ScreenForNull(dtRows.Rows(i)("Reason"), ""))
        Next
        Return nNum
    End Function

    Public Function GetFileRequests(ByVal nFileType As enuFileType, ByRef adDateRecorded() As Date, ByRef asFileNames() As String, ByRef asReasons() As String) As Integer
        Dim dtRows As DataTable = ReadFileRequests(nFileType)
        Dim nNum As Integer = dtRows.Rows.Count
        ReDim adDateRecorded(nNum - 1) : ReDim asFileNames(nNum - 1) : ReDim asReasons(nNum - 1)
        For i As Integer = 0 To nNum - 1
            adDateRecorded(i) = CDate(dtRows.Rows(i)("DateRecorded"))
            asFileNames(i) = CStr(dtRows.Rows(i)("FileName"))
            asReasons(i) = CStr(ScreenForNull(dtRows.Rows(i)("Reason"), ""))
        Next
        Return nNum
    End Function

    ''' <summary>
    ''' Object, so Nothing means no filter and a boxed enum value filters on FileType.
    ''' </summary>
    Private Function ReadFileRequests(ByVal nFileType As Object) As DataTable
        Dim dtRows As New DataTable
        If Not moDB.TableExists(FILE_REQUESTS_TABLE) Then
            ' A missing table returns an empty table with the read columns, so the callers' loops
            ' run zero times.
            dtRows.Columns.Add("DateRecorded", GetType(Date)) : dtRows.Columns.Add("FileName") : dtRows.Columns.Add("FileType", GetType(Integer)) : dtRows.Columns.Add("Reason")
            Return dtRows
        End If
        Dim oCmd As DbCommand
        If nFileType Is Nothing Then
            oCmd = NewCommand("SELECT * FROM [" & FILE_REQUESTS_TABLE & "] ORDER BY [DateRecorded]")
        Else
            oCmd = NewCommand("SELECT * FROM [" & FILE_REQUESTS_TABLE & "] WHERE [FileType]=? ORDER BY [DateRecorded]", CInt(nFileType))
        End If
        ' Disposes whichever command was built above.
        Using oCmd
            Using oReader As DbDataReader = oCmd.ExecuteReader()
                dtRows.Load(oReader)
            End Using
        End Using
        Return dtRows
    End Function

    Public Sub DeleteFileRequests()
        ' Empties the table but keeps it.
        If moDB.TableExists(FILE_REQUESTS_TABLE) Then moDB.ExecuteNonQuery("DELETE FROM [" & FILE_REQUESTS_TABLE & "]")
    End Sub

    Public Sub DeleteFileRequests(ByVal nFileType As enuFileType)
        If Not moDB.TableExists(FILE_REQUESTS_TABLE) Then Exit Sub
        Using oCmd As DbCommand = NewCommand("DELETE FROM [" & FILE_REQUESTS_TABLE & "] WHERE [FileType]=?", CInt(nFileType))
            oCmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub DeleteFileRequest(ByVal tSymbol As TypeSymbol)
        If Not moDB.TableExists(FILE_REQUESTS_TABLE) Then Exit Sub
        ' Matches on the Symbol column, so requests of every file type whose name gives this
        ' symbol are removed.
        Using oCmd As DbCommand = NewCommand("DELETE FROM [" & FILE_REQUESTS_TABLE & "] WHERE [Symbol]=?", tSymbol.sSymbol)
            oCmd.ExecuteNonQuery()
        End Using
    End Sub
#End Region

#Region "Corrupted symbol caches"
    Public Sub SetSymbolCacheCorrupted(ByVal tSymbol As TypeSymbol, ByVal nCorrupted As enuCorruptedData, ByVal sDescription As String)
        ' Earlier records for the symbol are removed first, so it keeps at most one record through
        ' this method.
        EnsureTable(CORRUPTED_TABLE, "[DateRecorded] DATETIME, [Symbol] TEXT(50), [Country] TEXT(10), [Exchange] TEXT(50), [Type] INTEGER, [Corrupted] INTEGER, [Description] TEXT(255)")
        DeleteSymbolCorruptedRecord(tSymbol)
        ' enuNotCorrupted only clears the symbol's record.
        If nCorrupted = enuCorruptedData.enuNotCorrupted Then Exit Sub
        Using oCmd As DbCommand = NewCommand("INSERT INTO [" & CORRUPTED_TABLE & "] ([DateRecorded], [Symbol], [Country], [Exchange], [Type], [Corrupted], [Description]) VALUES (?, ?, ?, ?, ?, ?, ?)", _
                                              Now, tSymbol.sSymbol, tSymbol.sCountry, tSymbol.sExchange, CInt(tSymbol.nType), CInt(nCorrupted), sDescription)
            oCmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function GetSymbolCorruptedRecords(ByRef adDateRecorded() As Date, ByRef atSymbol() As TypeSymbol, ByRef anCorruptedFlag() As enuCorruptedData, ByRef asDescription() As String) As Integer
        Dim dtRows As New DataTable
        If moDB.TableExists(CORRUPTED_TABLE) Then
            Using oCmd As DbCommand = NewCommand("SELECT * FROM [" & CORRUPTED_TABLE & "] ORDER BY [DateRecorded]")
                Using oReader As DbDataReader = oCmd.ExecuteReader()
                    dtRows.Load(oReader)
                End Using
            End Using
        End If
        Dim nNum As Integer = dtRows.Rows.Count
        ReDim adDateRecorded(nNum - 1) : ReDim atSymbol(nNum - 1) : ReDim anCorruptedFlag(nNum - 1) : ReDim asDescription(nNum - 1)
        For i As Integer = 0 To nNum - 1
            With dtRows.Rows(i)
                adDateRecorded(i) = CDate(.Item("DateRecorded"))
                ' A Null country reads as msCountry and a Null exchange as "".
                atSymbol(i) = New TypeSymbol(CStr(.Item("Symbol")), CStr(ScreenForNull(.Item("Country"), msCountry)), CStr(ScreenForNull(.Item("Exchange"), "")), CType(CInt(.Item("Type")), enuSymbolType))
                anCorruptedFlag(i) = CType(CInt(.Item("Corrupted")), enuCorruptedData)
                asDescription(i) = CStr(ScreenForNull(.Item("Description"), ""))
            End With
        Next
        Return nNum
    End Function

    Public Sub DeleteSymbolCorruptedRecords()
        If moDB.TableExists(CORRUPTED_TABLE) Then moDB.ExecuteNonQuery("DELETE FROM [" & CORRUPTED_TABLE & "]")
    End Sub

    Public Sub DeleteSymbolCorruptedRecord(ByVal tSymbol As TypeSymbol)
        If Not moDB.TableExists(CORRUPTED_TABLE) Then Exit Sub
        Using oCmd As DbCommand = NewCommand("DELETE FROM [" & CORRUPTED_TABLE & "] WHERE [Symbol]=?", tSymbol.sSymbol)
            oCmd.ExecuteNonQuery()
        End Using
    End Sub
#End Region

#Region "Fundamentals history"
    ''' <summary>Replaces the table with the one of the same name in another database file.</summary>
    Public Sub CopyTableFromExternalDB(ByVal sTable As String, ByVal sExternalDB As String)
        ' The external database's table of that name replaces the table of the same name here.
        moDB.CopyTable(sExternalDB, sTable, sTable)
    End Sub

    ''' <summary>The table and date column a fundamentals history field is kept in.</summary>
    Private Shared Sub FundamentalsTable(ByVal nFundamental As enuFundamentalHistoricalField, ByRef sTable As String, ByRef sDateField As String)
        ' The two rank fields are kept in ZacksRanking by Date, and every other field in
        ' FundamentalsHistory by QRepDate.
        If nFundamental = enuFundamentalHistoricalField.enuZacksRank OrElse nFundamental = enuFundamentalHistoricalField.enuZacksIndustryRank Then
            sTable = "ZacksRanking" : sDateField = "Date"
        Else
            sTable = "FundamentalsHistory" : sDateField = "QRepDate"
        End If
    End Sub

    ''' <summary>The symbol's rows of a fundamentals table, oldest first.</summary>
    Private Function ReadFundamentals(ByVal sTable As String, ByVal sDateField As String, ByVal sSymbol As String) As DataTable
        Dim dtRows As New DataTable
        ' A missing table gives a table with no rows, so every date reads as having no value.
        If Not moDB.TableExists(sTable) Then Return dtRows
        ' Ascending dates let RowIndexAsOf stop at the first row after the requested date.
        Using oCmd As DbCommand = NewCommand("SELECT * FROM [" & sTable & "] WHERE [Symbol]=? ORDER BY [" & sDateField & "]", sSymbol)
            Using oReader As DbDataReader = oCmd.ExecuteReader()
                dtRows.Load(oReader)
            End Using
        End Using
        Return dtRows
    End Function

    ''' <summary>For each date, the index of the last row dated on or before it (-1 when none).</summary>
    Private Shared Function RowIndexAsOf(ByVal dtRows As DataTable, ByVal sDateField As String, ByVal dDate As Date) As Integer
        ' A linear scan that stops at the first Null date or the first date after dDate; for
        ' example, rows dated 3/31, 6/30 and 9/30 with dDate 8/15 give index 1.
        Dim nIndex As Integer = -1
        For i As Integer = 0 To dtRows.Rows.Count - 1
            If IsDBNull(dtRows.Rows(i)(sDateField)) OrElse CDate(dtRows.Rows(i)(sDateField)) > dDate Then Exit For
            nIndex = i
        Next
        Return nIndex
    End Function

    ''' <summary>The field's value as of each date (nQuartersBack reports before the last one); Single.MinValue where none.</summary>
    Public Function GetFundamentalsTypeSingle(ByVal sSymbol As String, ByVal nFundamental As enuFundamentalHistoricalField, ByVal sField As String, ByVal adDates() As Date, ByVal nQuartersBack As Integer) As Single()
        Dim sTable As String = Nothing, sDateField As String = Nothing
        FundamentalsTable(nFundamental, sTable, sDateField)
        Dim dtRows As DataTable = ReadFundamentals(sTable, sDateField, sSymbol)
        ' One result for each requested date; an empty date array gives an empty result.
        Dim afData(adDates.Length - 1) As Single
        For i As Integer = 0 To adDates.Length - 1
            ' nQuartersBack steps back from the as-of row; for example, as-of index 3 with
            ' nQuartersBack 1 reads row 2.
            Dim nIndex As Integer = RowIndexAsOf(dtRows, sDateField, adDates(i)) - nQuartersBack
            ' Single.MinValue marks a date before the first row (after stepping back), a missing
            ' column or a Null value.
            If nIndex < 0 OrElse Not dtRows.Columns.Contains(sField) OrElse IsDBNull(dtRows.Rows(nIndex)(sField)) Then
                afData(i) = Single.MinValue
            Else
                ' Invariant culture, so a value stored as text converts the same way on any
                ' locale.
                afData(i) = Convert.ToSingle(dtRows.Rows(nIndex)(sField), CultureInfo.InvariantCulture)
            End If
        Next
        Return afData
    End Function

    ''' <summary>A date field of the fundamentals history as of each date; 1/1/1900 where none.</summary>
    Public Function GetFundamentalsTypeDate(ByVal sSymbol As String, ByVal sField As String, ByVal adDates() As Date) As Date()
        ' Always the FundamentalsHistory table, keyed by QRepDate.
        Dim dtRows As DataTable = ReadFundamentals("FundamentalsHistory", "QRepDate", sSymbol)
        Dim adData(adDates.Length - 1) As Date
        For i As Integer = 0 To adDates.Length - 1
            Dim nIndex As Integer = RowIndexAsOf(dtRows, "QRepDate", adDates(i))
            If nIndex < 0 OrElse Not dtRows.Columns.Contains(sField) OrElse IsDBNull(dtRows.Rows(nIndex)(sField)) Then
                ' 1/1/1900 marks a date before the first report, a missing column or a Null value.
                adData(i) = #1/1/1900#
            Else
                adData(i) = CDate(dtRows.Rows(nIndex)(sField))
            End If
        Next
        Return adData
    End Function

    ''' <summary>The date of the last quarterly report as of each date.</summary>
    Public Function GetFundamentalsQRepDate(ByVal sSymbol As String, ByVal adDates() As Date) As Date()
        ' Reading QRepDate itself gives the latest report date on or before each requested date.
        Return GetFundamentalsTypeDate(sSymbol, "QRepDate", adDates)
    End Function
#End Region

#Region "Update files"
    ''' <summary>Applies a database definition file (DBU script: "Operation|Table|Column|Data Type|Length|Modifier" lines).</summary>
    Public Function UpdateDatabaseDefinition(ByVal sInfoFile As String, ByVal bCheckOnly As Boolean) As Boolean
        Dim sText As String = File.ReadAllText(sInfoFile)
        Dim oReader As New StringReader(sText)
        ' The first line is "name=version", and only the text after "=" is parsed as the version.
        Dim asVersion() As String = oReader.ReadLine().Split("="c)
        ' A file newer than moVersionDBU is refused, while equal or older versions are accepted;
        ' for example, 2.1 against 2.0 throws.
        If New Version(asVersion(1)).CompareTo(moVersionDBU) > 0 Then Throw New ApplicationException("Invalid version. Database definition file not processed.")
        ' The reader is already past the version line, so only the definition lines reach
        ' UpdateDatabaseDefinition, split on macLineSeps(0).
        Return moDB.UpdateDatabaseDef(oReader, macLineSeps(0), bCheckOnly)
    End Function

    ''' <summary>Runs the SQL commands of a file ("name=version" line, then one command a line).</summary>
    Public Sub ProcessSQLCommands(ByVal sSQLFile As String)
        Dim asLines() As String = File.ReadAllLines(sSQLFile)
        ' Without lines there is no version line to check, so the file is refused.
        If asLines.Length = 0 Then Throw New ApplicationException("Empty SQL commands file.")
        Dim asVersion() As String = asLines(0).Split("="c)
        ' Same version rule as definition files, checked against moVersionSQL.
        If New Version(asVersion(1)).CompareTo(moVersionSQL) > 0 Then Throw New ApplicationException("Invalid version. SQL commands file not processed.")
        For i As Integer = 1 To asLines.Length - 1
            ' Runs the lines in file order and skips blank ones; a failing command throws and
            ' stops the ones after it.
            If asLines(i).Trim().Length > 0 Then moDB.ExecuteNonQuery(asLines(i))
        Next
    End Sub

    ''' <summary>Updates the symbols with a symbol information file (renames are not part of it).</summary>
    Public Sub UpdateSymbolInfo(ByVal sInfoFile As String, ByVal dUpdateDate As Date, ByVal bRemoveProcessedCommand As Boolean, _
                                ByRef atRenameRecs() As TypeRenameRec, ByRef nNumRenameRecs As Integer)
        ' No renames are reported; atRenameRecs is left as passed.
        nNumRenameRecs = 0
        ' The collection of updated fields is discarded here.
        UpdateTableDataDAO(sInfoFile, "Symbols", False, New Specialized.StringCollection)
        ' Reloads the copy so lookups see the updated rows.
        OpenObjects(False)
    End Sub

    Public Sub UpdateTableDataGeneric(ByVal sUpdateFile As String, ByRef colFieldsUpdated As Specialized.StringCollection)
        ' The table updated is always Symbols.
        UpdateTableDataDAO(sUpdateFile, "Symbols", False, colFieldsUpdated)
    End Sub

    Public Sub UpdateTableDataGenericDAO(ByVal sUpdateFile As String, ByRef colFieldsUpdated As Specialized.StringCollection)
        UpdateTableDataDAO(sUpdateFile, "Symbols", False, colFieldsUpdated)
    End Sub

    Public Sub UpdateFoldersInfo(ByVal sInfoFile As String, ByVal sTableName As String, ByVal sKeyField As String)
        ' Updates the table the caller names, and its updated fields are not returned.
        UpdateTableDataDAO(sInfoFile, sTableName, False, New Specialized.StringCollection)
    End Sub

    Public Sub UpdateFundamentalCriteriaInfo(ByVal sInfoFile As String, ByVal sTableName As String, ByVal sKeyField As String)
        UpdateTableDataDAO(sInfoFile, sTableName, False, New Specialized.StringCollection)
    End Sub

    Public Sub UpdateIndustryGroupInfo(ByVal sInfoFile As String, ByVal sTableName As String, ByVal sKeyField As String)
        UpdateTableDataDAO(sInfoFile, sTableName, False, New Specialized.StringCollection)
    End Sub

    Public Sub UpdateListsInfo(ByVal sInfoFile As String, ByVal sTableName As String, ByVal sKeyField As String)
        UpdateTableDataDAO(sInfoFile, sTableName, False, New Specialized.StringCollection)
    End Sub

    ''' <summary>Sets the given columns of every row of the table back to Null before an update file refills them.</summary>
    Private Sub ResetFieldValues(ByVal oWork As dao.Database, ByVal sTableName As String, ByVal asFields() As String, ByVal nFirst As Integer, ByVal nCount As Integer)
        ' An empty table name means Symbols.
        If String.IsNullOrEmpty(sTableName) Then sTableName = "Symbols"
        Dim sSet As String = ""
        ' Only the window nFirst to nFirst+nCount-1 of asFields is used, and empty entries are
        ' skipped; for example, nFirst 2 and nCount 3 read entries 2, 3 and 4.
        For i As Integer = nFirst To nFirst + nCount - 1
            If Not String.IsNullOrEmpty(asFields(i)) Then sSet &= If(sSet.Length > 0, ", ", "") & "[" & asFields(i) & "]=Null"
        Next
        ' No statement runs when nothing is left to set; otherwise the columns of every row become
        ' Null on the DAO database given.
        If sSet.Length > 0 Then oWork.Execute("UPDATE [" & sTableName & "] SET " & sSet)
    End Sub
#End Region

End Class
