' Stores and retrieves one consensus block's trained matrices, data-mining statistics and
' collected samples in a Jet database file. Each side, long or short, has its own set of tables,
' and every table name is built from the block's unique ID plus a suffix. SaveMatrix creates any
' missing tables, clears the symbol's old rows and appends new rows through a data adapter.
' Loading reads whole tables with LoadDataTables and then picks the symbol's rows with LoadMatrix
' or LoadMatrixStatistics. The shared flags mbGlobal and mbDataMining decide whether a Symbol
' column is used and which tables are touched, and some methods switch a flag briefly and then
' restore it.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports OSUtility
Imports OSUtility.modMiningUtils

''' <summary>
''' Persistence of the matrix in the strategy database, in tables named after the block's unique
''' ID: _Matrix (coefficients, one row per input), _Grid (bin bounds), _OutputGrid (101 points),
''' _Certainty (one row per epoch), _Stats1.._StatsN (data-mining statistics per bin) and the
''' block's collected samples in _Data. Per-symbol matrices add a Symbol column to every table but
''' _Data, which already has one.
''' </summary>
Partial Public Class CMatrix

    ''' <summary>
    ''' Builds an OLE DB connection string for the Jet provider on the file at sPath. Mode=Share
    ''' Deny None lets other connections open the same file while this one is open. Every method
    ''' that is given only a path opens its own connection with this string.
    ''' </summary>
    Private Shared Function ConnectionString(ByVal sPath As String) As String
        Return "Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sPath
    End Function

    ''' <summary>
    ''' Returns the suffix that separates the long stats tables from the short ones.
    ''' </summary>
    Private Shared Function Side(ByVal bLong As Boolean) As String
        Return CStr(IIf(bLong, "-L", "-S"))
    End Function

    ''' <summary>
    ''' Builds the name of an input's stats table. The input number is 1-based. For example, ID
    ''' "ABC", input 2 and long give "ABC_Stats2-L".
    ''' </summary>
    Private Shared Function StatsTable(ByVal sUniqueID As String, ByVal nInput As Integer, ByVal bLong As Boolean) As String
        Return sUniqueID & "_Stats" & nInput & Side(bLong)
    End Function

#Region " Existence "

    ''' <summary>A side is trained when its matrix table exists.</summary>
    Public Function CheckMatrixExistance(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef bLong As Boolean, ByRef bShort As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty

        ' The When filter runs before the stack unwinds, so Marshal.GetExceptionPointers still
        ' refers to the live exception and FilterNativeException can fill sNativeInfo. If the
        ' filter accepts the exception, it is logged and the function falls through to its default
        ' result, False.
        Try
            bLong = oConn.TableExists(sUniqueID & LONG_MATRIX_TABLE)
            bShort = oConn.TableExists(sUniqueID & SHORT_MATRIX_TABLE)
            ' The ByRef flags are set before the combined result, so callers can read which side
            ' exists as well as whether any side does.
            Return bLong Or bShort
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>Statistics exist when the first input's stats table does.</summary>
    Public Function CheckStatsExistance(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef bLong As Boolean, ByRef bShort As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            ' Only input 1 is checked, because stats tables are created for all inputs together.
            ' DeleteStats and LoadDataTables also start at 1 and stop at the first gap.
            bLong = oConn.TableExists(StatsTable(sUniqueID, 1, True))
            bShort = oConn.TableExists(StatsTable(sUniqueID, 1, False))
            Return bLong Or bShort
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Reports which sides have a table of collected samples, in the same way as the matrix check
    ''' above.
    ''' </summary>
    Public Function CheckDataExistance(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef bLong As Boolean, ByRef bShort As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            bLong = oConn.TableExists(sUniqueID & LONG_DATA_TABLE)
            bShort = oConn.TableExists(sUniqueID & SHORT_DATA_TABLE)
            Return bLong Or bShort
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The symbols with a trained per-symbol matrix (long table, else short), in name order.
    ''' False for a global matrix or when none is trained.
    ''' </summary>
    Public Function GetTrainedNets(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByRef asSymbols() As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim sTable As String
        Dim dtData As DataTable
        Dim oSymbols As New List(Of String)

        Try
            ' Cleared first, so that every False return leaves the caller with Nothing rather than
            ' a stale array.
            asSymbols = Nothing
            sTable = sUniqueID & LONG_MATRIX_TABLE
            ' Falls back to the short table only when the long table does not exist. If the long
            ' table exists but has no Symbol column, the method returns False without looking at
            ' the short table.
            If Not oConn.TableExists(sTable) Then sTable = sUniqueID & SHORT_MATRIX_TABLE
            ' A table without a Symbol column belongs to a global matrix, so there is no symbol
            ' list to return.
            If Not oConn.TableExists(sTable) OrElse Not oConn.FieldExists(sTable, "Symbol") Then Return False

            dtData = oConn.GetDataTable("SELECT DISTINCT [Symbol] FROM [" & sTable & "] ORDER BY [Symbol] ASC", sTable)
            For Each oRow As DataRow In dtData.Rows
                oSymbols.Add(CStr(oRow("Symbol")))
            Next
            dtData.Dispose()
            ' A per-symbol table that exists but holds no rows counts as untrained.
            If oSymbols.Count = 0 Then Return False
            asSymbols = oSymbols.ToArray()
            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Tells whether sSymbol is among the symbols returned by GetTrainedNets. Array.IndexOf
    ''' compares exactly and is case-sensitive, whereas IsSymbolRow ignores case.
    ''' </summary>
    Public Function IsTrainedSymbol(ByVal oConn As CADOConnection, ByVal sUniqueID As String, ByVal sSymbol As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim asSymbols() As String = Nothing

        Try
            If GetTrainedNets(oConn, sUniqueID, asSymbols) Then
                Return Array.IndexOf(asSymbols, sSymbol) >= 0
            End If
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

#End Region

#Region " Delete "

    ''' <summary>
    ''' Drops a table only if it exists, so the delete methods can run on a partly built database
    ''' without raising errors.
    ''' </summary>
    Private Shared Sub DropTable(ByVal oConn As CADOConnection, ByVal sTable As String)
        If oConn.TableExists(sTable) Then oConn.ExecuteNonQuery("DROP TABLE [" & sTable & "]")
    End Sub

    ''' <summary>Drops one side's matrix, grid, output-grid and certainty tables.</summary>
    Public Shared Sub DeleteMatrix(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean)
        Dim sNativeInfo As String = String.Empty
        ' Each delete method is Shared and opens its own connection on sPath, so it needs no
        ' loaded matrix and does not touch mbGlobal.
        Dim oConn As New CADOConnection(ConnectionString(sPath))

        Try
            oConn.Open()
            DropTable(oConn, sUniqueID & CStr(IIf(bLong, LONG_MATRIX_TABLE, SHORT_MATRIX_TABLE)))
            DropTable(oConn, sUniqueID & CStr(IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)))
            DropTable(oConn, sUniqueID & CStr(IIf(bLong, LONG_OUTPUTGRID_TABLE, SHORT_OUTPUTGRID_TABLE)))
            ' The INFO table is the one CreateAllTables builds with the Epoch, Certainty and
            ' OOSCertainty columns.
            DropTable(oConn, sUniqueID & CStr(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)))
            oConn.Close()
            oConn.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Drops one side's stats tables from _Stats1 upward, up to the first missing number.
    ''' </summary>
    Public Shared Sub DeleteStats(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean)
        Dim sNativeInfo As String = String.Empty
        Dim oConn As New CADOConnection(ConnectionString(sPath))
        Dim nInput As Integer = 1

        Try
            oConn.Open()
            ' The table name is re-tested on every pass. Numbering is contiguous from 1, so a gap
            ' ends the loop and any higher-numbered tables stay in place.
            Do While oConn.TableExists(StatsTable(sUniqueID, nInput, bLong))
                DropTable(oConn, StatsTable(sUniqueID, nInput, bLong))
                nInput += 1
            Loop
            oConn.Close()
            oConn.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>Drops one side's collected samples.</summary>
    Public Shared Sub DeleteSamples(ByVal sPath As String, ByVal sUniqueID As String, ByVal bLong As Boolean)
        Dim sNativeInfo As String = String.Empty
        Dim oConn As New CADOConnection(ConnectionString(sPath))

        Try
            oConn.Open()
            DropTable(oConn, sUniqueID & CStr(IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)))
            oConn.Close()
            oConn.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes both sides' samples and, unless collection resumes, their matrices and statistics.
    ''' </summary>
    Public Shared Sub DeleteResults(ByVal sPath As String, ByVal sUniqueID As String, ByVal bResume As Boolean)
        Dim sNativeInfo As String = String.Empty
        Dim bLong As Boolean

        Try
            ' Runs the long side first, then the short side. Samples are always dropped. Matrices
            ' and stats are kept only when bResume is True. Each call below opens and closes its
            ' own connection.
            For Each bLong In New Boolean() {True, False}
                DeleteSamples(sPath, sUniqueID, bLong)
                If Not bResume Then
                    DeleteMatrix(sPath, sUniqueID, bLong)
                    DeleteStats(sPath, sUniqueID, bLong)
                End If
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region

#Region " Create "

    ''' <summary>
    ''' The key columns: ID alone for a global matrix, ID and Symbol per symbol.
    ''' </summary>
    Private Function KeyFields(ByVal sKey As String) As String
        ' The Symbol column follows the key immediately. AddRows relies on this layout when it
        ' fills the Symbol column in place and takes the other values in order.
        If mbGlobal Then Return "[" & sKey & "] INT NOT NULL"
        Return "[" & sKey & "] INT NOT NULL, [Symbol] TEXT(255) NOT NULL"
    End Function

    ''' <summary>
    ''' Also supplies the closing parenthesis of the CREATE TABLE column list, so callers end their
    ''' SQL with this call rather than with ")".
    ''' </summary>
    Private Function PrimaryKey(ByVal sKey As String) As String
        If mbGlobal Then Return ", PRIMARY KEY ([" & sKey & "]))"
        Return ", PRIMARY KEY ([" & sKey & "], [Symbol]))"
    End Function

    ''' <summary>
    ''' Creates one side's matrix, grid, output-grid and certainty tables where missing, and with
    ''' bStats the stats tables for each input too.
    ''' </summary>
    Public Sub CreateAllTables(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal bStats As Boolean)
        Dim sNativeInfo As String = String.Empty
        Dim sTable As String
        Dim sSQL As String
        Dim n As Integer

        Try
            ' The connection must already be open. An existing table is left untouched, with the
            ' columns it was first created with, whatever mnNumBins is now.
            sTable = sUniqueID & CStr(IIf(bLong, LONG_MATRIX_TABLE, SHORT_MATRIX_TABLE))
            If Not oConn.TableExists(sTable) Then
                ' Columns are ID, Symbol (per symbol only), Bins, then C1 to C<mnNumBins>. For
                ' example, a global matrix with 3 bins gets ID, Bins, C1, C2 and C3 with primary
                ' key ID.
                sSQL = "CREATE TABLE [" & sTable & "] (" & KeyFields("ID") & ", [Bins] INT NOT NULL"
                For n = 1 To mnNumBins
                    sSQL &= ", [C" & n & "] FLOAT NOT NULL"
                Next
                oConn.ExecuteNonQuery(sSQL & PrimaryKey("ID"))
            End If

            sTable = sUniqueID & CStr(IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE))
            If Not oConn.TableExists(sTable) Then
                sSQL = "CREATE TABLE [" & sTable & "] (" & KeyFields("ID")
                ' The grid holds the inner boundaries between bins, which is one fewer than the
                ' number of bins: 5 bins give G1 to G4. With a single bin one column is still
                ' created, so every row carries at least one value.
                For n = 1 To Math.Max(mnNumBins - 1, 1)
                    sSQL &= ", [G" & n & "] FLOAT NOT NULL"
                Next
                oConn.ExecuteNonQuery(sSQL & PrimaryKey("ID"))
            End If

            sTable = sUniqueID & CStr(IIf(bLong, LONG_OUTPUTGRID_TABLE, SHORT_OUTPUTGRID_TABLE))
            If Not oConn.TableExists(sTable) Then
                ' One row per output-grid point. SaveMatrix keys these rows from 0, while matrix
                ' and grid IDs start at 1.
                oConn.ExecuteNonQuery("CREATE TABLE [" & sTable & "] (" & KeyFields("ID") & ", [Value] FLOAT NOT NULL" & PrimaryKey("ID"))
            End If

            sTable = sUniqueID & CStr(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE))
            If Not oConn.TableExists(sTable) Then
                ' One row per training epoch, keyed by Epoch from 1, with in-sample and
                ' out-of-sample certainty.
                oConn.ExecuteNonQuery("CREATE TABLE [" & sTable & "] (" & KeyFields("Epoch") & ", [Certainty] FLOAT NOT NULL, [OOSCertainty] FLOAT NOT NULL" & PrimaryKey("Epoch"))
            End If

            If bStats Then CreateStatTables(oConn, bLong, sUniqueID)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Creates one stats table per input, numbered 1 to mnNumInputs, keyed by Bin (plus Symbol).
    ''' Each row holds the summary statistics for one bin, and tables that already exist are
    ''' skipped.
    ''' </summary>
    Private Sub CreateStatTables(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String)
        Dim nInput As Integer
        Dim sTable As String

        For nInput = 1 To mnNumInputs
            sTable = StatsTable(sUniqueID, nInput, bLong)
            If Not oConn.TableExists(sTable) Then
                oConn.ExecuteNonQuery("CREATE TABLE [" & sTable & "] (" & KeyFields("Bin") & ", [AvgTarget] FLOAT NOT NULL, [Max] FLOAT NOT NULL, [Min] FLOAT NOT NULL, [BinHigh] FLOAT NOT NULL, [BinLow] FLOAT NOT NULL, [Median] FLOAT NOT NULL, [LowerQuartile] FLOAT NOT NULL, [UpperQuartile] FLOAT NOT NULL, [StDeviation] FLOAT NOT NULL, [Samples] INT NOT NULL" & PrimaryKey("Bin"))
            End If
        Next
    End Sub

#End Region

#Region " Save "

    ''' <summary>
    ''' Removes a symbol's rows from a per-symbol table (the symbol goes in as a parameter), or all
    ''' rows of a global one.
    ''' </summary>
    Private Sub ClearRows(ByVal oConn As CADOConnection, ByVal sTable As String, ByVal sSymbol As String)
        If Not oConn.TableExists(sTable) Then Exit Sub
        ' Runs directly on the underlying DbCommand, so the symbol goes in as a bound parameter
        ' rather than being pasted into the SQL text.
        Using oCmd As Common.DbCommand = oConn.Connection.CreateCommand()
            If mbGlobal Then
                ' In global mode the table has no Symbol column, so the whole table is emptied and
                ' sSymbol is ignored.
                oCmd.CommandText = "DELETE FROM [" & sTable & "]"
            Else
                oCmd.CommandText = "DELETE FROM [" & sTable & "] WHERE [Symbol] = @Symbol"
                Dim oParam As Common.DbParameter = oCmd.CreateParameter()
                oParam.ParameterName = "@Symbol"
                oParam.Value = sSymbol
                oCmd.Parameters.Add(oParam)
            End If
            oCmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Appends rows to a table through a data adapter, so values travel as parameters. Each row is
    ''' the key followed by the values in column order (the Symbol column filled per symbol).
    ''' </summary>
    Private Sub AddRows(ByVal oConn As CADOConnection, ByVal sTable As String, ByVal sSymbol As String, ByVal aoRows As List(Of Object()))
        ' WHERE 1 = 0 returns no rows but still brings the column schema, so the new rows match
        ' the table's real column order.
        Dim sSelect As String = "SELECT * FROM [" & sTable & "] WHERE 1 = 0"
        Dim dtData As DataTable = oConn.GetDataTable(sSelect, sTable)
        Dim oRow As DataRow
        Dim nCol, nValue As Integer

        For Each aoValues As Object() In aoRows
            oRow = dtData.NewRow()
            nValue = 0
            ' Walks the table's columns in order. The Symbol column gets sSymbol and each other
            ' column takes the next entry of aoValues. For a per-symbol matrix with columns ID,
            ' Symbol, Bins, C1 and so on, the row array must therefore be (ID, Bins, C1, ...),
            ' with no symbol in it.
            For nCol = 0 To dtData.Columns.Count - 1
                If String.Compare(dtData.Columns(nCol).ColumnName, "Symbol", True) = 0 Then
                    oRow(nCol) = sSymbol
                Else
                    oRow(nCol) = aoValues(nValue)
                    nValue += 1
                End If
            Next
            dtData.Rows.Add(oRow)
        Next
        ' All rows are written in one call through oConn.Update with the same SELECT. An empty
        ' aoRows adds nothing, and it is still called after ClearRows so the table ends up empty.
        oConn.Update(dtData, sSelect)
        dtData.Dispose()
    End Sub

    ''' <summary>
    ''' Writes one side's trained matrix (or, in data-mining mode, only its statistics) to the
    ''' database at Path, replacing what was stored for the same symbol.
    ''' </summary>
    Public Sub SaveMatrix(ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String)
        Dim sNativeInfo As String = String.Empty
        Dim oConn As New CADOConnection(ConnectionString(msPath))
        Dim aoRows As List(Of Object())
        Dim aoValues() As Object
        Dim nInput, n As Integer
        Dim sTable As String

        Try
            ' Symbol columns are declared NOT NULL, so a missing symbol is stored and matched as
            ' an empty string.
            If sSymbol Is Nothing Then sSymbol = ""
            oConn.Open()
            If Not mbDataMining Then
                ' The tables are ensured without stats here. Stats tables are created further down
                ' only when matVariableStats is set.
                CreateAllTables(oConn, bLong, sUniqueID, False)

                sTable = sUniqueID & CStr(IIf(bLong, LONG_MATRIX_TABLE, SHORT_MATRIX_TABLE))
                ClearRows(oConn, sTable, sSymbol)
                aoRows = New List(Of Object())
                For nInput = 0 To mnNumInputs - 1
                    ' The upper bound mnNumBins + 1 gives slots for ID, Bins and mnNumBins
                    ' coefficients. For example, with 3 bins index 0 is the ID, index 1 is the bin
                    ' count, and indexes 2 to 4 hold C1 to C3.
                    ReDim aoValues(mnNumBins + 1)
                    ' The stored ID is 1-based. LoadMatrix subtracts 1 to get back the input
                    ' index.
                    aoValues(0) = nInput + 1
                    aoValues(1) = CInt(manBins(nInput))
                    For n = 0 To mnNumBins - 1
                        aoValues(n + 2) = CDbl(mafCoefficients(nInput, n))
                    Next
                    aoRows.Add(aoValues)
                Next
                AddRows(oConn, sTable, sSymbol, aoRows)

                sTable = sUniqueID & CStr(IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE))
                ClearRows(oConn, sTable, sSymbol)
                aoRows = New List(Of Object())
                For nInput = 0 To mnNumInputs - 1
                    ' Sized to match the grid columns. With 5 bins the bound is 4, so index 0 is
                    ' the ID and indexes 1 to 4 take mafGrid(nInput, 0 to 3). With 1 bin the bound
                    ' is 1, so the single column takes mafGrid(nInput, 0).
                    ReDim aoValues(Math.Max(mnNumBins - 1, 1))
                    aoValues(0) = nInput + 1
                    For n = 0 To Math.Max(mnNumBins - 2, 0)
                        aoValues(n + 1) = CDbl(mafGrid(nInput, n))
                    Next
                    aoRows.Add(aoValues)
                Next
                AddRows(oConn, sTable, sSymbol, aoRows)

                sTable = sUniqueID & CStr(IIf(bLong, LONG_OUTPUTGRID_TABLE, SHORT_OUTPUTGRID_TABLE))
                ClearRows(oConn, sTable, sSymbol)
                aoRows = New List(Of Object())
                ' The loop includes OUTPUT_GRID_POINTS itself, so it writes OUTPUT_GRID_POINTS + 1
                ' rows keyed 0 upward. LoadMatrix uses each key directly as the index into
                ' mafOutputGrid.
                For n = 0 To OUTPUT_GRID_POINTS
                    aoRows.Add(New Object() {n, CDbl(mafOutputGrid(n))})
                Next
                AddRows(oConn, sTable, sSymbol, aoRows)

                sTable = sUniqueID & CStr(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE))
                ClearRows(oConn, sTable, sSymbol)
                aoRows = New List(Of Object())
                ' mafOOSCertainty is read with the same index as mafCertainty, so it must be at
                ' least as long. If no certainty history exists, the table is still cleared and
                ' stays empty.
                If mafCertainty IsNot Nothing Then
                    For n = 0 To mafCertainty.Length - 1
                        aoRows.Add(New Object() {n + 1, CDbl(mafCertainty(n)), CDbl(mafOOSCertainty(n))})
                    Next
                End If
                AddRows(oConn, sTable, sSymbol, aoRows)
            End If

            ' This block runs in both modes. Outside data-mining mode the statistics are written
            ' whenever they have been computed.
            If matVariableStats IsNot Nothing Then
                CreateStatTables(oConn, bLong, sUniqueID)
                For nInput = 0 To mnNumInputs - 1
                    sTable = StatsTable(sUniqueID, nInput + 1, bLong)
                    ClearRows(oConn, sTable, sSymbol)
                    aoRows = New List(Of Object())
                    With matVariableStats(nInput)
                        ' Each input's arrays are walked by the length of anSamples. Bin keys are
                        ' 0-based, and all ten statistic arrays must be at least that long.
                        For n = 0 To .anSamples.Length - 1
                            aoRows.Add(New Object() {n, CDbl(.afAvg(n)), CDbl(.afMax(n)), CDbl(.afMin(n)), CDbl(.afBinHigh(n)), CDbl(.afBinLow(n)), CDbl(.afMedian(n)), CDbl(.afQuartileDown(n)), CDbl(.afQuartileUp(n)), CDbl(.afStDev(n)), .anSamples(n)})
                        Next
                    End With
                    AddRows(oConn, sTable, sSymbol, aoRows)
                Next
            End If
            oConn.Close()
            oConn.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

#End Region

#Region " Load "

    ''' <summary>
    ''' All rows of a table ordered by its key (and symbol), or Nothing when the table is missing
    ''' or empty.
    ''' </summary>
    Private Function ReadTable(ByVal oConn As CADOConnection, ByVal sTable As String, ByVal sKey As String) As DataTable
        Dim dtData As DataTable

        If Not oConn.TableExists(sTable) Then Return Nothing
        ' Rows are sorted by key and then by symbol. Once filtered to one symbol, the rows
        ' therefore come in key order, and LoadMatrixStatistics and SideInfo rely on this.
        dtData = oConn.GetDataTable("SELECT * FROM [" & sTable & "] ORDER BY [" & sKey & "] ASC" & CStr(IIf(mbGlobal, "", ", [Symbol] ASC")), sTable)
        ' A table that exists but is empty comes back as Nothing, just like a missing table, so
        ' callers cannot tell the two apart.
        If dtData Is Nothing OrElse dtData.Rows.Count = 0 Then Return Nothing
        Return dtData
    End Function

    ''' <summary>
    ''' Reads one side's stored tables. In data-mining mode only the stats tables are read;
    ''' otherwise the matrix, grid and output grid must exist and hold rows (the certainty table is
    ''' optional). Stats tables are read from _Stats1 up to the first missing one.
    ''' </summary>
    Public Function LoadDataTables(ByVal oConn As CADOConnection, ByVal bLong As Boolean, ByVal sUniqueID As String, ByRef dtMatrix As DataTable, ByRef dtGrid As DataTable, ByRef dtOutputGrid As DataTable, ByRef dtCertainty As DataTable, ByRef adtStats() As DataTable) As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim nStats As Integer

        Try
            ' In data-mining mode the four ByRef tables are not assigned at all. They keep
            ' whatever the caller passed in.
            If Not mbDataMining Then
                dtMatrix = ReadTable(oConn, sUniqueID & CStr(IIf(bLong, LONG_MATRIX_TABLE, SHORT_MATRIX_TABLE)), "ID")
                dtGrid = ReadTable(oConn, sUniqueID & CStr(IIf(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)), "ID")
                dtOutputGrid = ReadTable(oConn, sUniqueID & CStr(IIf(bLong, LONG_OUTPUTGRID_TABLE, SHORT_OUTPUTGRID_TABLE)), "ID")
                dtCertainty = ReadTable(oConn, sUniqueID & CStr(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)), "Epoch")
                ' A missing or empty certainty table does not cause failure here. GetCertainty and
                ' SideInfo handle its absence themselves.
                If dtMatrix Is Nothing OrElse dtGrid Is Nothing OrElse dtOutputGrid Is Nothing Then Return False
            End If

            ' nStats starts at 0, so input 1's table is probed first and the array grows by one
            ' slot per table found. If no stats table exists, adtStats is left as passed in. A
            ' stats table that exists but is empty leaves a Nothing slot.
            Do While oConn.TableExists(StatsTable(sUniqueID, nStats + 1, bLong))
                ReDim Preserve adtStats(nStats)
                adtStats(nStats) = ReadTable(oConn, StatsTable(sUniqueID, nStats + 1, bLong), "Bin")
                nStats += 1
            Loop
            ' True even when no stats table was found, and in data-mining mode even when none of
            ' the matrix tables exist.
            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' In global mode every row matches. Otherwise the Symbol column is compared with sSymbol,
    ''' ignoring case.
    ''' </summary>
    Private Function IsSymbolRow(ByVal oRow As DataRow, ByVal sSymbol As String) As Boolean
        If mbGlobal Then Return True
        Return String.Compare(CStr(oRow("Symbol")), sSymbol, True) = 0
    End Function

    ''' <summary>
    ''' Fills the matrix from tables read by LoadDataTables: the symbol's rows for a per-symbol
    ''' matrix, all rows for a global one. The bins come from the input types when given, else from
    ''' the stored counts. False when a table holds no row for the symbol.
    ''' </summary>
    Public Function LoadMatrix(ByVal dtMatrix As DataTable, ByVal dtGrid As DataTable, ByVal dtOutputGrid As DataTable, ByVal sSymbol As String, ByVal anInputTypes() As Integer) As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim nInput, n, nRows As Integer

        Try
            If dtMatrix Is Nothing OrElse dtGrid Is Nothing OrElse dtOutputGrid Is Nothing Then Return False
            ' Runs before any row is copied, so the arrays filled below are prepared first.
            ResetMatrixDimension()

            nRows = 0
            For Each oRow As DataRow In dtMatrix.Rows
                If IsSymbolRow(oRow, sSymbol) Then
                    ' Stored IDs are 1-based: ID 3 fills input index 2. Rows whose ID falls
                    ' outside 1 to mnNumInputs are skipped and do not count toward nRows.
                    nInput = CInt(oRow("ID")) - 1
                    If nInput >= 0 AndAlso nInput < mnNumInputs Then
                        manBins(nInput) = CShort(oRow("Bins"))
                        For n = 0 To mnNumBins - 1
                            ' Reads C1 to C<mnNumBins> using the current mnNumBins, so the stored
                            ' table must have at least that many coefficient columns.
                            mafCoefficients(nInput, n) = CSng(oRow("C" & (n + 1)))
                        Next
                        nRows += 1
                    End If
                End If
            Next
            ' The row counter is reset for each table. Each of the three tables must supply at
            ' least one matching row, otherwise False is returned, and rows copied earlier stay in
            ' the arrays.
            If nRows = 0 Then Return False

            nRows = 0
            For Each oRow As DataRow In dtGrid.Rows
                If IsSymbolRow(oRow, sSymbol) Then
                    nInput = CInt(oRow("ID")) - 1
                    If nInput >= 0 AndAlso nInput < mnNumInputs Then
                        ' Reads G1 to G<max(mnNumBins - 1, 1)>, the same range that
                        ' CreateAllTables and SaveMatrix use.
                        For n = 0 To Math.Max(mnNumBins - 2, 0)
                            mafGrid(nInput, n) = CSng(oRow("G" & (n + 1)))
                        Next
                        nRows += 1
                    End If
                End If
            Next
            If nRows = 0 Then Return False

            nRows = 0
            For Each oRow As DataRow In dtOutputGrid.Rows
                If IsSymbolRow(oRow, sSymbol) Then
                    ' The output-grid ID is 0-based and is used directly as the array index,
                    ' matching the keys SaveMatrix writes.
                    mafOutputGrid(CInt(oRow("ID"))) = CSng(oRow("Value"))
                    nRows += 1
                End If
            Next
            If nRows = 0 Then Return False

            ' Runs last, so when input types are given, whatever SetBinArray does takes effect
            ' after the stored Bins values have been loaded.
            If anInputTypes IsNot Nothing Then SetBinArray(anInputTypes)
            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Loads one side's matrix for a symbol from the database at Path.
    ''' </summary>
    Public Function LoadMatrix(ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim oConn As New CADOConnection(ConnectionString(msPath))
        Dim dtMatrix As DataTable = Nothing, dtGrid As DataTable = Nothing, dtOutputGrid As DataTable = Nothing
        Dim dtCertainty As DataTable = Nothing
        Dim adtStats() As DataTable = Nothing
        ' mbDataMining is cleared while the tables are read so that LoadDataTables fetches the
        ' matrix tables even in data-mining mode. It is restored right afterwards. The stats and
        ' certainty tables that are also read are not used here.
        Dim bDataMining As Boolean = mbDataMining
        Dim bRet As Boolean

        Try
            oConn.Open()
            mbDataMining = False
            bRet = LoadDataTables(oConn, bLong, sUniqueID, dtMatrix, dtGrid, dtOutputGrid, dtCertainty, adtStats)
            mbDataMining = bDataMining
            oConn.Close()
            oConn.Dispose()
            If Not bRet Then Return False
            ' Passes Nothing for the input types, so the stored Bins counts are the ones loaded.
            Return LoadMatrix(dtMatrix, dtGrid, dtOutputGrid, sSymbol, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Reads one side's data-mining statistics for a symbol into matVariableStats. False when an
    ''' input's table is missing or holds no row for the symbol.
    ''' </summary>
    Public Function LoadMatrixStatistics(ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim oConn As New CADOConnection(ConnectionString(msPath))
        Dim dtData As DataTable
        Dim nInput, nBin As Integer
        Dim oRows As List(Of DataRow)
        Dim bRet As Boolean = True

        Try
            oConn.Open()
            ' Replaces any statistics held before. With zero inputs the array is empty and the
            ' method returns True.
            ReDim matVariableStats(mnNumInputs - 1)
            For nInput = 0 To mnNumInputs - 1
                dtData = ReadTable(oConn, StatsTable(sUniqueID, nInput + 1, bLong), "Bin")
                oRows = New List(Of DataRow)
                If dtData IsNot Nothing Then
                    For Each oRow As DataRow In dtData.Rows
                        If IsSymbolRow(oRow, sSymbol) Then oRows.Add(oRow)
                    Next
                End If
                ' Stops at the first input without matching rows. Earlier inputs keep their loaded
                ' statistics and later entries stay unfilled.
                If oRows.Count = 0 Then
                    bRet = False
                    Exit For
                End If
                With matVariableStats(nInput)
                    ReDim .afAvg(oRows.Count - 1) : ReDim .afMax(oRows.Count - 1) : ReDim .afMin(oRows.Count - 1)
                    ReDim .afBinHigh(oRows.Count - 1) : ReDim .afBinLow(oRows.Count - 1) : ReDim .afMedian(oRows.Count - 1)
                    ReDim .afQuartileDown(oRows.Count - 1) : ReDim .afQuartileUp(oRows.Count - 1) : ReDim .afStDev(oRows.Count - 1)
                    ReDim .anSamples(oRows.Count - 1)
                    ' Rows are already sorted by Bin, so a row's position among the filtered rows
                    ' is its bin index. The stored Bin value itself is not read.
                    For nBin = 0 To oRows.Count - 1
                        .afAvg(nBin) = CSng(oRows(nBin)("AvgTarget"))
                        .afMax(nBin) = CSng(oRows(nBin)("Max"))
                        .afMin(nBin) = CSng(oRows(nBin)("Min"))
                        .afBinHigh(nBin) = CSng(oRows(nBin)("BinHigh"))
                        .afBinLow(nBin) = CSng(oRows(nBin)("BinLow"))
                        .afMedian(nBin) = CSng(oRows(nBin)("Median"))
                        .afQuartileDown(nBin) = CSng(oRows(nBin)("LowerQuartile"))
                        .afQuartileUp(nBin) = CSng(oRows(nBin)("UpperQuartile"))
                        .afStDev(nBin) = CSng(oRows(nBin)("StDeviation"))
                        .anSamples(nBin) = CInt(oRows(nBin)("Samples"))
                    Next
                End With
            Next
            oConn.Close()
            oConn.Dispose()
            Return bRet
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

#End Region

#Region " Information "

    ''' <summary>
    ''' Epochs with in-sample and out-of-sample certainty of the long matrix (the short one when no
    ''' long matrix exists) for a symbol, or for the global matrix.
    ''' </summary>
    Public Sub GetCertainty(ByVal sPath As String, ByVal sUniqueID As String, ByVal bGlobal As Boolean, ByVal sSymbol As String, ByRef nIterations As Integer, ByRef afCertainty() As Single, ByRef nOOSIterations As Integer, ByRef afOOSCertainty() As Single)
        Dim sNativeInfo As String = String.Empty
        Dim oConn As New CADOConnection(ConnectionString(sPath))
        Dim dtData As DataTable
        Dim oRows As New List(Of DataRow)
        ' ReadTable and IsSymbolRow read mbGlobal, so it is set to the caller's bGlobal for the
        ' read and restored before the connection closes.
        Dim bGlobalSaved As Boolean = mbGlobal
        Dim n As Integer

        Try
            nIterations = 0
            nOOSIterations = 0
            afCertainty = Nothing
            afOOSCertainty = Nothing
            oConn.Open()
            mbGlobal = bGlobal
            dtData = ReadTable(oConn, sUniqueID & LONG_INFO_TABLE, "Epoch")
            ' The short table is used only when the long one is missing or empty. A long table
            ' with rows, but none for this symbol, still yields no result.
            If dtData Is Nothing Then dtData = ReadTable(oConn, sUniqueID & SHORT_INFO_TABLE, "Epoch")
            If dtData IsNot Nothing Then
                For Each oRow As DataRow In dtData.Rows
                    If IsSymbolRow(oRow, sSymbol) Then oRows.Add(oRow)
                Next
            End If
            mbGlobal = bGlobalSaved
            oConn.Close()
            oConn.Dispose()
            ' Without matching rows both counts stay 0 and both arrays stay Nothing.
            If oRows.Count = 0 Then Exit Sub

            ReDim afCertainty(oRows.Count - 1)
            ReDim afOOSCertainty(oRows.Count - 1)
            For n = 0 To oRows.Count - 1
                afCertainty(n) = CSng(oRows(n)("Certainty"))
                afOOSCertainty(n) = CSng(oRows(n)("OOSCertainty"))
            Next
            nIterations = oRows.Count
            ' Both series come from the same rows, so both counts equal the number of epochs
            ' found. For example, 12 epoch rows give 12 and 12.
            nOOSIterations = oRows.Count
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Text reports on the trained long and short matrices: epochs, final certainties and, for a
    ''' global matrix, the number of samples collected (from the block's settings).
    ''' </summary>
    Public Sub GetNetworkInfo(ByVal sPath As String, ByVal sUniqueID As String, ByVal sSymbol As String, ByRef sResultLong As String, ByRef sResultShort As String)
        Dim sNativeInfo As String = String.Empty
        Dim oConn As New CADOConnection(ConnectionString(sPath))
        Dim oIni As CIni
        Dim bLong, bShort As Boolean

        Try
            oConn.Open()
            CheckMatrixExistance(oConn, sUniqueID, bLong, bShort)
            sResultLong = ""
            sResultShort = ""
            ' The settings object is created only when at least one side has a matrix. SideInfo
            ' reads it only in global mode.
            If bLong Or bShort Then oIni = New CIni(sPath, sUniqueID)
            If bLong Then sResultLong = SideInfo(oConn, oIni, sUniqueID, True, sSymbol)
            If bShort Then sResultShort = SideInfo(oConn, oIni, sUniqueID, False, sSymbol)
            If oIni IsNot Nothing Then oIni.Dispose()
            oConn.Close()
            oConn.Dispose()
            ' This text goes into sResultLong. sResultShort stays empty.
            If Not (bLong Or bShort) Then sResultLong = TL("No matrices for this Consensus block were trained yet.")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one side's report. It counts the symbol's certainty rows as epochs and takes the last
    ''' matching row as the final epoch. Because rows arrive in ascending Epoch order, three rows
    ''' for epochs 1 to 3 report 3 epochs and epoch 3's certainties.
    ''' </summary>
    Private Function SideInfo(ByVal oConn As CADOConnection, ByVal oIni As CIni, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String) As String
        Dim dtData As DataTable
        Dim oLast As DataRow = Nothing
        Dim nEpochs As Integer
        Dim sRet As String
        Dim nSamples As Integer

        sRet = TL(CStr(IIf(bLong, "A consensus matrix for longs was trained.", "A consensus matrix for shorts was trained."))) & vbNewLine
        dtData = ReadTable(oConn, sUniqueID & CStr(IIf(bLong, LONG_INFO_TABLE, SHORT_INFO_TABLE)), "Epoch")
        If dtData IsNot Nothing Then
            For Each oRow As DataRow In dtData.Rows
                If IsSymbolRow(oRow, sSymbol) Then
                    oLast = oRow
                    nEpochs += 1
                End If
            Next
        End If
        If oLast IsNot Nothing Then
            sRet &= TL("Number of epochs: ") & nEpochs & "." & vbNewLine
            ' Certainties are printed with two decimals and a percent sign. For example, 63.456
            ' prints as 63.46 %.
            sRet &= TL("Final certainty: ") & Format(CSng(oLast("Certainty")), "0.00") & " %." & vbNewLine
            sRet &= TL("Out-of-sample certainty: ") & Format(CSng(oLast("OOSCertainty")), "0.00") & " %." & vbNewLine
        End If
        If mbGlobal Then
            ' The sample count is read from the block's settings under Samples, NumLong or
            ' NumShort, with 0 as the default. A count of 0 adds no line.
            nSamples = oIni.LoadData("Samples", CStr(IIf(bLong, "NumLong", "NumShort")), 0)
            If nSamples > 0 Then sRet &= TL("Number of collected samples: ") & nSamples & "." & vbNewLine
        End If
        Return sRet
    End Function

#End Region

End Class
