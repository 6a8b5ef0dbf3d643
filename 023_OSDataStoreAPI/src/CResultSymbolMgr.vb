' Maps one result symbol identity (symbol, country, exchange, symbol type, periodicity,
' compression) to an integer SymbolIndex row in a DAO database's SymbolInfo table, and runs read
' queries and bulk deletes against that table. A caller builds the object around an open database,
' may set MemoryDatabase, then calls SetSymbolInfo; that stores the six fields, builds a semicolon
' key and, unless in memory mode, seeks the index through GetSymbolIndex, which inserts a row
' through a saved query and seeks again when none exists. The stored fields are shared state read
' by the seek, insert and delete helpers, so they must be set before those run. MemoryDatabase
' must be set before SetSymbolInfo because it decides whether any database lookup happens. Most
' public members catch exceptions that pass modOTError.FilterNativeException, log them and do not
' rethrow, so the caller then gets the return type's default value.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility.modDBUtils

Public Class CResultSymbolMgr

#Region "Variable Declarations"
    ''' <summary>
    ''' Used both as a literal table name in SQL and as the prefix for the index and saved query
    ''' names. For example, "SymbolInfo" joined with "_INSERT_SYMBOL" names the query def
    ''' "SymbolInfo_INSERT_SYMBOL".
    ''' </summary>
    Private Const SYMBOL_INFO_TABLE As String = "SymbolInfo"
    ''' <summary>
    ''' Joined with the table name, this names the index "SymbolInfo_SEEK_RESULTS". GetSymbolIndex
    ''' seeks on it with six values in the order symbol, country, exchange, type, periodicity,
    ''' compression, so the index's key fields must have that same order.
    ''' </summary>
    Private Const INDEX_NAME_SEEK As String = "_SEEK_RESULTS"

    ''' <summary>
    ''' Suffixes for saved parameter queries in the database. The insert and the _PC delete are
    ''' given all six identity fields, while the plain delete is given only the first four.
    ''' </summary>
    Private Const QUERYDEF_INSERT As String = "_INSERT_SYMBOL"
    Private Const QUERYDEF_DELETE As String = "_DELETE_SYMBOL"
    Private Const QUERYDEF_DELETE_PC As String = "_DELETE_SYMBOL_PC"

    ''' <summary>
    ''' The six identity fields are written only by the SetSymbolInfo overloads. They are read as
    ''' parameters by InsertSymbolInfo, DeleteResults, DeleteSymbolInfoPC and the seek in
    ''' GetSymbolIndex.
    ''' </summary>
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As EldeLin.enuSymbolType
    Private mnPeriodicity As EldeLin.enuPeriodicity
    Private mnCompression As Short
    ''' <summary>
    ''' Holds -1 in memory mode. It holds 0 when there is no database or when the seek still finds
    ''' nothing after an insert. Otherwise it holds the SymbolIndex column of the matching row,
    ''' unless the caller supplied it through the second SetSymbolInfo overload.
    ''' </summary>
    Private mnSymbolIndex As Integer
    Private msKey As String

    Private moDBResults As DAO.Database
    ''' <summary>
    ''' When True, every database-touching method returns before using moDBResults. SetSymbolInfo
    ''' then stores -1 as the index instead of seeking.
    ''' </summary>
    Private mbMemoryDatabase As Boolean
#End Region

#Region "Class Initialize/Terminate"
    ''' <summary>
    ''' The database reference is stored without a check. Methods that test IsNothing(moDBResults)
    ''' return early when it is missing; the delete-by-list methods do not test it.
    ''' </summary>
    Public Sub New(ByVal oDBResults As DAO.Database)
        moDBResults = oDBResults
    End Sub

    ''' <summary>
    ''' The only step here is suppressing finalization; the database held in moDBResults is neither
    ''' closed nor released by this class.
    ''' </summary>
    Public Sub Dispose()
        Dim sProcStack As String = String.Empty

        Try

            GC.SuppressFinalize(Me)

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
        End Try

    End Sub

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Sets the current identity and resolves its SymbolIndex from the database. That resolution
    ''' can add a new SymbolInfo row when no row matches all six fields.
    ''' </summary>
    Public Sub SetSymbolInfo(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short)
        Dim sProcStack As String = String.Empty

        Try

            msSymbol = sSymbol
            msCountry = sCountry
            msExchange = sExchange
            mnSymbolType = nSymbolType
            mnPeriodicity = nPeriodicity
            mnCompression = nCompression
            ' The key is built before the index lookup, so Key is valid even if the lookup throws
            ' and is logged. Example: "ABC", "US", "XNYS", type 1, periodicity 2, compression 5
            ' give "ABC;US;XNYS;1;2;5".
            msKey = MakeKey(msSymbol, msCountry, msExchange, mnSymbolType, mnPeriodicity, mnCompression)

            ' Memory mode must already be chosen at this point. Setting MemoryDatabase later does
            ' not redo or undo the lookup.
            If mbMemoryDatabase Then
                mnSymbolIndex = -1
            Else
                ' GetSymbolIndex may run InsertSymbolInfo. An error from it is logged in the catch
                ' below and leaves mnSymbolIndex at its previous value.
                mnSymbolIndex = GetSymbolIndex()
            End If

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Overload for callers that already know the index. It stores the index as given and makes no
    ''' database call, so no row is looked up or created.
    ''' </summary>
    Public Sub SetSymbolInfo(ByVal nSymbolIndex As Integer, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short)
        Dim sProcStack As String = String.Empty

        Try

            mnSymbolIndex = nSymbolIndex
            msSymbol = sSymbol
            msCountry = sCountry
            msExchange = sExchange
            mnSymbolType = nSymbolType
            mnPeriodicity = nPeriodicity
            mnCompression = nCompression
            ' Builds the same six-part, semicolon-separated text as MakeKey, so keys from both
            ' overloads compare equal for the same identity.
            msKey = msSymbol & ";" & msCountry & ";" & msExchange & ";" & CInt(mnSymbolType).ToString & ";" & CInt(nPeriodicity).ToString & ";" & CInt(nCompression).ToString()

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
        End Try

    End Sub


    ''' <summary>
    ''' Returns the SymbolIndex values of every SymbolInfo row for sSymbol that also has a row in
    ''' sTableName. It returns Nothing when there is no database, when in memory mode, or when no
    ''' rows match.
    ''' </summary>
    Public Function GetIndexes(ByVal sSymbol As String, ByVal sTableName As String) As Integer()
        Dim sProcStack As String = String.Empty
        Dim rsTemp As DAO.Recordset
        Dim sSQL As String
        Dim nIndexes() As Integer = Nothing
        Dim nUBound As Integer

        Try

            ' See if there is a database to connect to
            If IsNothing(moDBResults) Then Return Nothing

            ' See if we are running in memory
            If mbMemoryDatabase Then Return Nothing

            ' fixup the table name
            sTableName = SQLFixup(sTableName)

            ' Filters on Symbol only, so one symbol stored under several countries, exchanges or
            ' periodicities yields several indexes. An index appears once per joined row in
            ' sTableName, so it can repeat.
            sSQL = "SELECT [" & SYMBOL_INFO_TABLE & "].[SymbolIndex] FROM [" & SYMBOL_INFO_TABLE & "] " _
                    & "INNER JOIN [" & sTableName & "] ON [SymbolInfo].[SymbolIndex] =  " _
                    & "  [" & sTableName & "].[SymbolIndex] WHERE [SymbolInfo].[Symbol] = '" & _
                SQLFixup(sSymbol) & "'"
            ' A forward-only, read-only recordset allows a single pass, which is all the loop
            ' below needs.
            rsTemp = moDBResults.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenForwardOnly, DAO.RecordsetOptionEnum.dbReadOnly)
            With rsTemp
                Try
                    ' The array grows by one per row. With three rows it is ReDim'd to upper
                    ' bounds 0, 1 and 2 and returned with length 3. With no rows it stays Nothing,
                    ' not an empty array.
                    Do While Not .EOF
                        ' Increment the array, preserve the values
                        ReDim Preserve nIndexes(nUBound)
                        ' set it
                        nIndexes(nUBound) = CInt(rsTemp.Fields("SymbolIndex").Value)
                        ' increment it
                        nUBound = nUBound + 1
                        ' next record
                        .MoveNext()
                    Loop
                Finally
                    ' Closing in Finally releases the recordset even when reading a field throws,
                    ' for example on a Null SymbolIndex that CInt cannot convert.
                    .Close()
                End Try
            End With

            ' Return the indexes
            Return nIndexes


        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Lists SymbolInfo symbols that have the given periodicity and compression and also appear in
    ''' sFilterTable. A match needs the same symbol, country, exchange and type, read from the
    ''' filter table's Symbol, Country, ExchangeName and Type columns.
    ''' </summary>
    Public Function GetSymbols(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal sFilterTable As String) As String()
        Dim sProcStack As String = String.Empty
        Dim rsTemp As DAO.Recordset
        Dim sSQL As String
        Dim asRet() As String = Nothing
        Dim nIndex As Integer

        Try
            ' See if there is a database to connect to
            If IsNothing(moDBResults) Then Return Nothing

            ' See if we are running in memory
            If mbMemoryDatabase Then Return Nothing

            ' Create the SQL
            sSQL = "SELECT [" & SYMBOL_INFO_TABLE & "].[Symbol] FROM [" & SYMBOL_INFO_TABLE & "] " _
                & "INNER JOIN [" & sFilterTable & "] ON [SymbolInfo].[Symbol]=[" & sFilterTable & "].[Symbol] " _
                & "AND [SymbolInfo].[Country]=[" & sFilterTable & "].[Country] " _
                & "AND [SymbolInfo].[Exchange]=[" & sFilterTable & "].[ExchangeName] " _
                & "AND [SymbolInfo].[SymbolType]=[" & sFilterTable & "].[Type] " _
                & "WHERE [Periodicity] = " & CInt(nPeriodicity) & " AND " _
                & "      [Compression] = " & CInt(nCompression)
            ' Open the recordset
            rsTemp = moDBResults.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenForwardOnly, DAO.RecordsetOptionEnum.dbReadOnly)
            With rsTemp
                Try
                    ' The array grows one slot per row, so a query with no matches returns
                    ' Nothing. A symbol appears once per matching row in the filter table.
                    Do While Not .EOF
                        ' Increment the array, preserve the values
                        ReDim Preserve asRet(nIndex)
                        ' set it
                        asRet(nIndex) = CStr(rsTemp.Fields("Symbol").Value)
                        ' increment it
                        nIndex = nIndex + 1
                        ' next record
                        .MoveNext()
                    Loop
                Finally
                    .Close()
                End Try
            End With

            ' Return the symbols
            Return asRet

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Like GetSymbols, but also requires a row in sOrdersTable with the same SymbolIndex, and
    ''' sorts by symbol. A symbol repeats once for each matching order row.
    ''' </summary>
    Public Function GetOrderSymbols(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal sOrdersTable As String, ByVal sFilterTable As String) As String()
        Dim sProcStack As String = String.Empty
        Dim rsTemp As DAO.Recordset
        Dim sSQL As String
        Dim asRet() As String = Nothing
        Dim nIndex As Integer

        Try

            ' See if there is a database to connect to
            If IsNothing(moDBResults) Then Return Nothing

            ' See if we are running in memory
            If mbMemoryDatabase Then Return Nothing

            ' Create the SQL
            sSQL = "SELECT [SymbolInfo].[Symbol] FROM ([SymbolInfo] " _
                & "INNER JOIN [" & SQLFixup(sOrdersTable) & "] " _
                & "ON [" & SQLFixup(sOrdersTable) & "].[SymbolIndex] = [SymbolInfo].[SymbolIndex]) " _
                & "INNER JOIN [" & sFilterTable & "] ON [SymbolInfo].[Symbol]=[" & sFilterTable & "].[Symbol] " _
                & "AND [SymbolInfo].[Country]=[" & sFilterTable & "].[Country] " _
                & "AND [SymbolInfo].[Exchange]=[" & sFilterTable & "].[ExchangeName] " _
                & "AND [SymbolInfo].[SymbolType]=[" & sFilterTable & "].[Type] " _
                & "WHERE [SymbolInfo].[Periodicity] = " & CInt(nPeriodicity) & " AND " _
                & "      [SymbolInfo].[Compression] = " & CInt(nCompression) _
                & " ORDER BY [SymbolInfo].[Symbol]"
            ' Open the recordset
            rsTemp = moDBResults.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenForwardOnly, DAO.RecordsetOptionEnum.dbReadOnly)
            With rsTemp
                Try
                    ' Rows arrive already sorted by the ORDER BY, so the array keeps that order.
                    Do While Not .EOF
                        ' Increment the array, preserve the values
                        ReDim Preserve asRet(nIndex)
                        ' set it
                        asRet(nIndex) = CStr(rsTemp.Fields("Symbol").Value)
                        ' increment it
                        nIndex = nIndex + 1
                        ' next record
                        .MoveNext()
                    Loop
                Finally
                    .Close()
                End Try
            End With

            ' Return the symbols
            Return asRet

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Counts the rows that GetOrderSymbols would return for the same arguments. COUNT counts
    ''' joined rows, not distinct symbols.
    ''' </summary>
    Public Function GetOrderCount(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal sOrdersTable As String, ByVal sFilterTable As String) As Integer
        Dim sProcStack As String = String.Empty
        Dim rsTemp As DAO.Recordset
        Dim sSQL As String
        Dim nRet As Integer

        Try

            ' See if there is a database to connect to
            If IsNothing(moDBResults) Then Return Nothing

            ' See if we are running in memory
            If mbMemoryDatabase Then Return Nothing

            ' Create the SQL
            sSQL = "SELECT COUNT([SymbolInfo].[Symbol]) As [NumSymbols] FROM ([SymbolInfo] " _
                & "INNER JOIN [" & SQLFixup(sOrdersTable) & "] " _
                & "ON [" & SQLFixup(sOrdersTable) & "].[SymbolIndex] = [SymbolInfo].[SymbolIndex]) " _
                & "INNER JOIN [" & sFilterTable & "] ON [SymbolInfo].[Symbol]=[" & sFilterTable & "].[Symbol] " _
                & "AND [SymbolInfo].[Country]=[" & sFilterTable & "].[Country] " _
                & "AND [SymbolInfo].[Exchange]=[" & sFilterTable & "].[ExchangeName] " _
                & "AND [SymbolInfo].[SymbolType]=[" & sFilterTable & "].[Type] " _
                & "WHERE [SymbolInfo].[Periodicity] = " & CInt(nPeriodicity) & " AND " _
                & "      [SymbolInfo].[Compression] = " & CInt(nCompression)
            ' Open the recordset
            rsTemp = moDBResults.OpenRecordset(sSQL, DAO.RecordsetTypeEnum.dbOpenForwardOnly, DAO.RecordsetOptionEnum.dbReadOnly)
            With rsTemp
                Try
                    ' A COUNT query returns one row even when nothing matches. The EOF test is a
                    ' guard that leaves nRet at 0.
                    If Not .EOF Then
                        nRet = CInt(rsTemp.Fields("NumSymbols").Value)
                    End If
                Finally
                    .Close()
                End Try
            End With

            ' Return the symbols
            Return nRet

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
        End Try

    End Function


#End Region

#Region "Data Methods"
    ''' <summary>
    ''' Adds a SymbolInfo row for the current six fields through the saved insert query. It has no
    ''' Try, so a failure reaches GetSymbolIndex's caller, and it returns False in memory mode. Any
    ''' SymbolIndex generated for the new row is not read here; GetSymbolIndex seeks for it
    ''' afterwards.
    ''' </summary>
    Private Function InsertSymbolInfo() As Boolean
        Dim qdfInsert As DAO.QueryDef

        ' See if there is a database to connect to
        If Not mbMemoryDatabase Then

            ' get the query 
            qdfInsert = moDBResults.QueryDefs(SYMBOL_INFO_TABLE & QUERYDEF_INSERT)

            ' populate the parameters
            qdfInsert.Parameters("parSymbol").Value = msSymbol
            ' Each parameter name must match a parameter declared in the saved query. A misspelled
            ' name raises an error from the Parameters collection.
            qdfInsert.Parameters("parCountry").Value = msCountry
            qdfInsert.Parameters("parExchange").Value = msExchange
            qdfInsert.Parameters("parSymbolType").Value = mnSymbolType
            qdfInsert.Parameters("parPeriodicity").Value = mnPeriodicity
            qdfInsert.Parameters("parCompression").Value = mnCompression

            ' execute the query
            qdfInsert.Execute()

            ' return success
            Return True
        End If

    End Function

    ''' <summary>
    ''' Links FocusList and, when it can, DynamicScanSymbols from the profile database at
    ''' sProfileDBPath. It then deletes every SymbolInfo row whose symbol is in neither table and
    ''' drops the links.
    ''' </summary>
    Public Sub DeleteSymbolsNotInFL(ByVal sProfileDBPath As String)
        Dim sProcStack As String = String.Empty
        Dim sSQL As String

        Try

            ' do we have a connection?
            If mbMemoryDatabase Then Exit Sub

            ' make sure all tables are unlocked
            moDBResults.TableDefs.Refresh()

            ' see if the table is already here
            If Not DAOTableExists(moDBResults, TableName) Then Exit Sub

            ' see if FocusList and DynamicScanSymbols are here
            If Not DAOTableExists(moDBResults, "FocusList") Then
                ' create it if it isn't
                DAOCreateLinkedTable(moDBResults, "FocusList", "FocusList", sProfileDBPath)
            End If

            ' Starts True so a DynamicScanSymbols table that already exists is used. It becomes
            ' False only when creating the link throws.
            Dim bDynamicScanSymbolsExist As Boolean = True

            If Not DAOTableExists(moDBResults, "DynamicScanSymbols") Then
                ' create it if it isn't but not all templates (old ones can't link to a non-existing table)
                Try
                    ' The error from a profile database without this table is caught here and only
                    ' switches the query to the FocusList-only form.
                    DAOCreateLinkedTable(moDBResults, "DynamicScanSymbols", "DynamicScanSymbols", sProfileDBPath)
                Catch ex As Exception
                    bDynamicScanSymbolsExist = False
                End Try
            End If

            ' now, delete all the symbols not in FL or 
            ' DynamicScanSymbols if the linked table exists.
            If bDynamicScanSymbolsExist Then
                ' A row is deleted only when both left joins find no match. A symbol in FocusList
                ' alone, or in DynamicScanSymbols alone, is kept; a symbol in neither is removed.
                ' Access SQL needs the parentheses around the first join to chain a second join.
                sSQL = "DELETE [" & SQLFixup(TableName) & "].* FROM ([" & SQLFixup(TableName) & "]" _
                    & " LEFT JOIN [FocusList] ON [" & SQLFixup(TableName) & "].[Symbol] = [FocusList].[Symbol])" _
                    & " LEFT JOIN [DynamicScanSymbols] ON [" & SQLFixup(TableName) & "].[Symbol] = [DynamicScanSymbols].[Symbol]" _
                    & " WHERE [FocusList].[Symbol] IS NULL AND [DynamicScanSymbols].[Symbol] IS NULL"
            Else
                ' Fallback form with a single join, used when DynamicScanSymbols could not be
                ' linked. Only FocusList membership keeps a row.
                sSQL = "DELETE [" & SQLFixup(TableName) & "].* FROM [" & SQLFixup(TableName) & "]" _
                    & " LEFT JOIN [FocusList] ON [" & SQLFixup(TableName) & "].[Symbol] = [FocusList].[Symbol]" _
                    & " WHERE [FocusList].[Symbol] IS NULL"
            End If


            ' With dbFailOnError a failed delete rolls back and throws. The links are
            ' still removed below.
            Try
                moDBResults.Execute(sSQL, DAO.RecordsetOptionEnum.dbFailOnError)
            Finally
                ' FocusList is dropped here even when it existed before this call.
                ' DynamicScanSymbols is dropped whenever the flag is True, including when it
                ' already existed.
                DAODeleteTable(moDBResults, "FocusList")
                If bDynamicScanSymbolsExist Then
                    DAODeleteTable(moDBResults, "DynamicScanSymbols")
                End If
            End Try
        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes SymbolInfo rows whose symbol is missing from a list table, or for which the SQL
    ''' condition in sKeepFilter is false. When bStaticList is True the list is FocusList from
    ''' sProfilePath; otherwise it is Symbols from sOmniDataDBPath.
    ''' </summary>
    Public Sub DeleteSymbolsByFilter(ByVal sProfilePath As String, ByVal sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
        Dim sProcStack As String = String.Empty
        Dim sSQL As String
        Dim sDBPath As String
        Dim sTable As String
        Dim bTempTableCreated As Boolean

        Try

            ' do we have a connection?
            If mbMemoryDatabase Then Exit Sub

            ' make sure all tables are unlocked
            moDBResults.TableDefs.Refresh()

            ' see if the table is already here
            If Not DAOTableExists(moDBResults, TableName) Then Exit Sub

            ' Decide on DB and table based on filter type
            sDBPath = IIf(bStaticList, sProfilePath, sOmniDataDBPath)
            ' IIf evaluates both branches and returns Object. Option Strict Off lets the result be
            ' assigned to a String.
            sTable = IIf(bStaticList, "FocusList", "Symbols")

            ' The link is created only when the table is missing. The flag records that, so the
            ' Finally below drops only a link this call made.
            If Not DAOTableExists(moDBResults, sTable) Then
                ' create it if it isn't
                DAOCreateLinkedTable(moDBResults, sTable, sTable, sDBPath)
                ' remember that we created it
                bTempTableCreated = True
            End If

            ' now, delete all the symbols not in the filter list
            sSQL = "DELETE [" & TableName & "].* FROM [" & TableName & "]" _
                & " LEFT JOIN [" & sTable & "] ON [" & TableName & "].[Symbol] = [" & sTable & "].[Symbol]" _
                & " WHERE (NOT (" & sKeepFilter & ")) OR [" & sTable & "].[Symbol] IS NULL"

            ' Delete multiple symbols at once
            Try
                ' With dbFailOnError the whole delete is rolled back and an error is raised if any
                ' row fails. The outer catch logs that error after the Finally has run.
                moDBResults.Execute(sSQL, DAO.RecordsetOptionEnum.dbFailOnError)
            Finally
                If bTempTableCreated Then
                    DAODeleteTable(moDBResults, sTable)
                End If
            End Try
        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the saved delete query with only symbol, country, exchange and type as parameters.
    ''' Which rows it removes depends on that saved query's SQL. It returns False without touching
    ''' the database when there is none or when in memory mode.
    ''' </summary>
    Private Function DeleteResults() As Boolean
        Dim qdfDelete As DAO.QueryDef

        ' See if there is a database to connect to
        If IsNothing(moDBResults) Then Return False

        ' See if we are running in memory
        If mbMemoryDatabase Then Return False

        ' Delete the indicators
        qdfDelete = moDBResults.QueryDefs(SYMBOL_INFO_TABLE & QUERYDEF_DELETE)
        qdfDelete.Parameters("parSymbol").Value = msSymbol
        qdfDelete.Parameters("parCountry").Value = msCountry
        qdfDelete.Parameters("parExchange").Value = msExchange
        qdfDelete.Parameters("parSymbolType").Value = mnSymbolType
        qdfDelete.Execute()

        ' return success
        Return True

    End Function

    ''' <summary>
    ''' Same pattern as DeleteResults, but it passes all six identity fields. The saved _PC query
    ''' can therefore target a single periodicity and compression.
    ''' </summary>
    Private Function DeleteSymbolInfoPC() As Boolean
        Dim qdfDelete As DAO.QueryDef

        ' See if there is a database to connect to
        If IsNothing(moDBResults) Then Return False

        ' See if we are running in memory
        If mbMemoryDatabase Then Return False

        ' Delete the store date/time
        qdfDelete = moDBResults.QueryDefs(SYMBOL_INFO_TABLE & QUERYDEF_DELETE_PC)
        qdfDelete.Parameters("parSymbol").Value = msSymbol
        qdfDelete.Parameters("parCountry").Value = msCountry
        qdfDelete.Parameters("parExchange").Value = msExchange
        qdfDelete.Parameters("parSymbolType").Value = mnSymbolType
        qdfDelete.Parameters("parPeriodicity").Value = mnPeriodicity
        qdfDelete.Parameters("parCompression").Value = mnCompression
        qdfDelete.Execute()

        ' return success
        Return True

    End Function

#End Region


#Region "Public Properties"

    ' Symbol being used
    Public ReadOnly Property Symbol() As String
        Get
            Dim sProcStack As String = String.Empty

            Try

                ' Like the other identity properties, this returns the value from the last
                ' SetSymbolInfo call, or Nothing before any call.
                Return msSymbol

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
            End Try

        End Get
    End Property

    ' Country being used
    Public ReadOnly Property Country() As String
        Get
            Dim sProcStack As String = String.Empty

            Try

                Return msCountry

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
            End Try

        End Get
    End Property

    ' Exchange being used
    Public ReadOnly Property Exchange() As String
        Get
            Dim sProcStack As String = String.Empty

            Try

                Return msExchange

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
            End Try

        End Get
    End Property

    ' The primary type of symbol being used
    Public ReadOnly Property SymbolType() As EldeLin.enuSymbolType
        Get
            Dim sProcStack As String = String.Empty

            Try

                Return mnSymbolType

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
            End Try

        End Get
    End Property

    ' The periodicity of the results to be stored
    Public ReadOnly Property Periodicity() As EldeLin.enuPeriodicity
        Get
            Dim sProcStack As String = String.Empty

            Try

                Return mnPeriodicity

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
            End Try

        End Get
    End Property

    ' The compression factor
    Public ReadOnly Property Compression() As Short
        Get
            Dim sProcStack As String = String.Empty

            Try

                Return mnCompression

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
            End Try

        End Get
    End Property


    ' Memory Database option
    Public Property MemoryDatabase() As Boolean
        Get
            Dim sProcStack As String = String.Empty

            Try

                Return mbMemoryDatabase

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            ' Only stores the flag. It does not clear mnSymbolIndex, so switching modes after
            ' SetSymbolInfo leaves an index from the previous mode.
            mbMemoryDatabase = Value

        End Set
    End Property

    ' Symbol index
    Public ReadOnly Property SymbolIndex() As Integer
        Get
            Dim sProcStack As String = String.Empty

            Try
                ' -1 means memory mode, and 0 means no database or no row found. Any other value
                ' came from the database or from the caller of the second overload.
                Return mnSymbolIndex

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
            End Try

        End Get
    End Property

    ' Symbol Key
    Public ReadOnly Property Key() As String
        Get
            Dim sProcStack As String = String.Empty

            Try
                ' Empty until a SetSymbolInfo overload has run.
                Return msKey

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
            End Try

        End Get
    End Property

    Public ReadOnly Property TableName() As String
        Get
            Dim sProcStack As String = String.Empty

            Try

                ' Returns the fixed table name that the delete-by-list methods use in their
                ' existence checks and SQL.
                Return SYMBOL_INFO_TABLE

            Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
            End Try

        End Get
    End Property


#End Region

#Region "Private Methods"

#Region "Helper Functions"
    ' Make a symbol cache key
    Public Shared Function MakeKey(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short) As String
        Dim sProcStack As String = String.Empty

        Try
            ' Shared, so other code can build the same cache key without an instance. CInt turns
            ' each enum into its number, for example symbol "ABC", country "US", exchange "" with
            ' values 1, 2, 5 give "ABC;US;;1;2;5". Separators are not escaped, so a semicolon
            ' inside a field changes how the parts split.
            Return sSymbol & ";" & sCountry & ";" & sExchange & ";" & CInt(nSymbolType).ToString() & ";" & CInt(nPeriodicity).ToString() & ";" & CInt(nCompression).ToString()

        Catch exc As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcStack)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
        End Try

    End Function

    ''' <summary>
    ''' Seek-or-insert lookup of the current identity's SymbolIndex. It returns 0 when moDBResults
    ''' is Nothing or no row is found even after inserting, and -1 in memory mode.
    ''' </summary>
    Private Function GetSymbolIndex() As Integer
        Dim tdfTemp As DAO.Recordset
        Dim nRet As Integer


        ' see if anyone needs to use this
        If Not IsNothing(moDBResults) Then

            ' Repeats the memory check made by the caller, so the method behaves the same when
            ' called directly.
            If mbMemoryDatabase = True Then
                nRet = -1
            Else
                ' Open the table
                tdfTemp = moDBResults.OpenRecordset(SYMBOL_INFO_TABLE, DAO.RecordsetTypeEnum.dbOpenTable)
                With tdfTemp
                    Try
                        ' set the indeces
                        .Index = SYMBOL_INFO_TABLE & INDEX_NAME_SEEK

                        ' do the seek
                        .Seek("=", msSymbol, msCountry, msExchange, mnSymbolType, mnPeriodicity, mnCompression)

                        ' if we found it
                        If .NoMatch = False Then
                            ' Option Strict Off allows the field's Object value to be assigned to
                            ' an Integer without a cast.
                            nRet = tdfTemp.Fields("SymbolIndex").Value
                            ' otherwise, create it and get it
                        Else
                            ' set all the parameters & make the new record
                            InsertSymbolInfo()

                            ' do the seek again
                            .Seek("=", msSymbol, msCountry, msExchange, mnSymbolType, mnPeriodicity, mnCompression)
                            ' The table recordset was opened before the insert. This second seek
                            ' is what finds the new row, and if it still misses, nRet stays 0.
                            If .NoMatch = False Then
                                nRet = tdfTemp.Fields("SymbolIndex").Value
                            End If
                        End If
                    Finally
                        ' close the table
                        .Close()
                    End Try
                End With
            End If

        End If

        ' When moDBResults is Nothing, nRet was never set and 0 is returned.
        Return nRet

    End Function

#End Region


#End Region

End Class
