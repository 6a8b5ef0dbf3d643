' Builds and drops the Jet database tables in which the genetic algorithm run named by msName
' stores its data, rules, statistics, grid bounds, disabled genes and iteration info, in the
' database file at msPath. Most tables come in a long or short variant chosen by bLong, and their
' names are msName (usually passed through SQLFixup) plus a suffix constant. The public Create
' methods open their own connection and first call a private Delete overload on that same
' connection, so an existing table is replaced rather than clashing. When mbDynamic is set, the
' key column loses its PRIMARY KEY and a DATE column is added; stats and disabled-genes tables
' then get a unique (Gene, Date) index instead. Gene columns are spread across continuation tables
' of at most MAX_GENES_PER_TABLE genes each, keyed by the same Rec or ID value.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports EldeLin
Imports OSVBA
Imports OSUtility
Imports OSUtility.modFileIO
Imports OSUtility.CADOConnection
Imports System.IO
Imports System.ServiceModel
Imports OSGeneticAlgorithmSolver.modGlobals
Imports System.Runtime.InteropServices


Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable


    ''' <summary>
    ''' Opens a private connection to the database at msPath and hands it to the DeleteStatsTable
    ''' overload that takes a connection. That overload chooses the long or short table.
    ''' </summary>
    Public Sub DeleteStatsTable(ByVal bLong As Boolean)
        Dim sProcName As String = ""

        Try
            Dim adoDatabase As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            adoDatabase.Open()
            ' The connection overload does the dropping, so CreateStatsTable can reuse it on a
            ' connection that is already open.
            DeleteStatsTable(adoDatabase, bLong)
            adoDatabase.Close()
            adoDatabase.Dispose()
            Exit Sub

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try
    End Sub

    ''' <summary>
    ''' Drops the long or short disabled-genes table on the caller's open connection. The caller
    ''' keeps ownership of the connection, which is neither opened nor closed here.
    ''' </summary>
    Private Sub DeleteDisabledGenesTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean)
        ' The name is built exactly as CreateDisabledGenesTable builds it, so this drops the table
        ' that method made.
        Dim strSQL As String = SQLFixup(msName) & If(bLong,
                                                     LONG_DISABLEDGENES_TABLE,
                                                     SHORT_DISABLEDGENES_TABLE)

        ' The existence check makes the drop a no-op when the table is absent, so calling this
        ' before a first create is harmless.
        If oConn.TableExists(strSQL) Then
            oConn.ExecuteNonQuery("DROP TABLE [" & strSQL & "]")
        End If

    End Sub
    ''' <summary>
    ''' Public wrapper that opens its own connection so callers outside a create sequence can drop
    ''' the disabled-genes table.
    ''' </summary>
    Public Sub DeleteDisabledGenesTable(ByVal bLong As Boolean)
        Dim sProcName As String = ""

        Try
            Dim adoDatabase As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            adoDatabase.Open()
            DeleteDisabledGenesTable(adoDatabase, bLong)
            adoDatabase.Close()
            adoDatabase.Dispose()
            Exit Sub

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try
    End Sub


    ''' <summary>
    ''' Drops the long or short info table on the caller's open connection, if it exists. The name
    ''' matches the one CreateInfoTable builds.
    ''' </summary>
    Private Sub DeleteInfoTable(ByVal oConn As CADOConnection, ByVal bLong As Boolean)
        Dim strSQL As String = SQLFixup(msName) & If(bLong,
                                                     LONG_INFO_TABLE,
                                                     SHORT_INFO_TABLE)

        If oConn.TableExists(strSQL) Then
            oConn.ExecuteNonQuery("DROP TABLE [" & strSQL & "]")
        End If

    End Sub
    ''' <summary>
    ''' Public wrapper around the connection overload above. It opens and closes its own connection
    ''' to msPath.
    ''' </summary>
    Public Sub DeleteInfoTable(ByVal bLong As Boolean)
        Dim sProcName As String = ""

        Try
            Dim adoDatabase As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            adoDatabase.Open()
            DeleteInfoTable(adoDatabase, bLong)
            adoDatabase.Close()
            adoDatabase.Dispose()
            Exit Sub

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try
    End Sub


    ''' <summary>
    ''' Creates the data table 
    ''' </summary>
    ''' <remarks>Tables are created as ~MODELNAME~_Data, ~MODELNAME~_Data2, ~MODELNAME~_Data3, etc. if >220 Genes</remarks>
    Public Sub CreateDataTable(ByVal nNumGenes As Integer)
        Dim sProcName As String = ""

        Try
            Dim strSQL As String
            Dim i As Integer
            Dim nTable As Integer
            ' The connection is created here but opened only after the CREATE statement has been
            ' assembled.
            Dim adoDatabase As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            Dim nMaxGeneNumber As Integer

            ' This main table uses msName unchanged and the literal suffix "_Data", not SQLFixup
            ' or DATA_TABLE as the continuation tables do. Nothing is dropped first, so the tables
            ' must not already exist.
            strSQL = "CREATE TABLE [" & msName & "_Data] "
            strSQL = strSQL & "([Rec]                  INT Not NULL, " &
                              "[Symbol]                TEXT(255) Not NULL, " &
                              "[Date]                  DATE Not NULL, " &
                              "[TargetDateLong]        DATE Not NULL, " &
                              "[TargetDateShort]       DATE Not NULL, " &
                              "[BarsInTradeLong]       INT Not NULL, " &
                              "[ProfitLong]            SINGLE Not NULL, " &
                              "[APRLong]               SINGLE Not NULL, " &
                              "[SNRLong]               SINGLE Not NULL, " &
                              "[WildersRiskLong]       SINGLE Not NULL, " &
                              "[ExcursionLong]         SINGLE Not NULL, " &
                              "[VBATargetLong]         SINGLE Not NULL, " &
                              "[BarsInTradeShort]      INT Not NULL, " &
                              "[ProfitShort]           SINGLE Not NULL, " &
                              "[APRShort]              SINGLE Not NULL, " &
                              "[SNRShort]              SINGLE Not NULL, " &
                              "[WildersRiskShort]      SINGLE Not NULL, " &
                              "[ExcursionShort]        SINGLE Not NULL, " &
                              "[VBATargetShort]        SINGLE Not NULL, " &
                              "[SignalType]            INT Not NULL, " &
                              "[FilterLong]            BIT Not NULL, " &
                              "[FilterShort]           BIT Not NULL, " &
                              "[FilterIndexLong]       INT Not NULL, " &
                              "[FilterIndexShort]      INT Not NULL, "

            ' Only the first MAX_GENES_PER_TABLE genes go in the main table; with nNumGenes = 0 it
            ' gets no gene columns, just the fixed per-record columns.
            nMaxGeneNumber = System.Math.Min(nNumGenes, MAX_GENES_PER_TABLE)
            For i = 1 To nMaxGeneNumber
                strSQL = strSQL & "[Gene" & i & "] SINGLE Not NULL, "
            Next

            ' Rec is the key shared with every continuation table, so a record's genes can be
            ' joined back across tables.
            strSQL = strSQL & "Primary Key ([Rec]))"

            adoDatabase.Open()
            ' The inner Finally disposes the connection even when a CREATE fails. Close is skipped
            ' in that case, and the exception goes on to the outer handler.
            Try
                adoDatabase.ExecuteNonQuery(strSQL)

                ' create additional tables if necessary for > 220 genes
                nTable = 2
                ' Table n holds genes (n-1)*M+1 through min(nNumGenes, n*M), where M is
                ' MAX_GENES_PER_TABLE. For example, nNumGenes = 2M+5 creates table 2 with genes
                ' M+1..2M and table 3 with 2M+1..2M+5, then stops because 2M+5 is not greater than
                ' 3M (M > 5). With nNumGenes = M the condition M > M is false, so only the main
                ' table exists.
                Do While (nNumGenes > (nTable - 1) * MAX_GENES_PER_TABLE)
                    ' Continuation tables are numbered from 2 and appended straight to msName &
                    ' DATA_TABLE. Each holds only Rec and its slice of gene columns.
                    strSQL = "CREATE TABLE [" & msName & DATA_TABLE & nTable.ToString & "] "
                    strSQL = strSQL & "([Rec]                  INT Not NULL, "

                    For i = ((nTable - 1) * MAX_GENES_PER_TABLE) + 1 To System.Math.Min(nNumGenes, nTable * MAX_GENES_PER_TABLE)
                        strSQL = strSQL & "[Gene" & i & "] SINGLE Not NULL, "
                    Next

                    strSQL = strSQL & "Primary Key ([Rec]))"

                    adoDatabase.ExecuteNonQuery(strSQL)

                    nTable += 1
                Loop

                adoDatabase.Close()
            Finally
                adoDatabase.Dispose()
            End Try

            ' Symbols and groups tables are created only after every data table succeeds. They
            ' have no handler of their own, so a failure there falls to this method's handler and
            ' the lists below are then left unchanged.
            CreateSymbolsTable()
            CreateGroupsTable()

            ' The in-memory symbol and group lists are reset to empty alongside the freshly
            ' created, empty tables.
            mlistSymbols = New SortedList(Of String, Integer)
            mlistGroups = New SortedList(Of String, Integer)

            Exit Sub

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    
    ''' <summary>
    ''' Creates the symbols table for this run, mapping an integer ID key to a symbol string.
    ''' Exceptions are not caught here; they reach CreateDataTable's handler, and Dispose runs
    ''' either way.
    ''' </summary>
    Private Sub CreateSymbolsTable()
        Dim strSQL As String

        Dim adoDatabase As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

        adoDatabase.Open()

        Try
            ' Like the main data table, this name uses msName without SQLFixup. It is not dropped
            ' first, so it must not already exist.
            strSQL = "CREATE TABLE [" & msName & "_Symbols] ([ID]                 INT Not NULL, " &
                                  "[Symbol]              TEXT(255) Not NULL, Primary Key ([ID]))"
            adoDatabase.ExecuteNonQuery(strSQL)

            adoDatabase.Close()
        Finally
            adoDatabase.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' Creates the groups table as an ID-keyed list of group names, built the same way as the
    ''' symbols table.
    ''' </summary>
    Private Sub CreateGroupsTable()
        Dim strSQL As String

        Dim adoDatabase As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

        adoDatabase.Open()

        Try
            ' Group is bracketed because it is an SQL reserved word.
            strSQL = "CREATE TABLE [" & msName & "_Groups] ([ID]                 INT Not NULL, " &
                                  "[Group]               TEXT(255) Not NULL, Primary Key ([ID]))"
            adoDatabase.ExecuteNonQuery(strSQL)

            adoDatabase.Close()
        Finally
            adoDatabase.Dispose()
        End Try


    End Sub


    ''' <summary>
    ''' Recreates the long or short info table, which holds one row per iteration with average
    ''' fitness and rules found; in dynamic mode it holds one row per iteration and date.
    ''' </summary>
    Public Sub CreateInfoTable(ByVal bLong As Boolean)
        Dim sProcName As String = ""

        Try
            Dim strSQL As String
            Dim adoDatabase As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            Dim strTable As String = SQLFixup(msName) & If(bLong,
                                                               LONG_INFO_TABLE,
                                                               SHORT_INFO_TABLE)
            adoDatabase.Open()

            ' Drops the old table on this connection first, so the CREATE below does not collide
            ' with a previous run's table.
            DeleteInfoTable(adoDatabase, bLong)

            strSQL = "CREATE TABLE [" & strTable & "] (Iteration INT "
            ' In static mode the statement becomes "(Iteration INT PRIMARY KEY Not NULL,
            ' AvgFitness FLOAT Not NULL, RulesFound INT Not NULL)". In dynamic mode Iteration has
            ' no key, so the same iteration may repeat, and a DATE column follows it.
            If Not mbDynamic Then
                strSQL = strSQL & "PRIMARY KEY "
            End If
            strSQL = strSQL & "Not NULL, "
            If mbDynamic Then
                strSQL = strSQL & "[DATE] DATE Not NULL, "
            End If
            strSQL = strSQL & "AvgFitness FLOAT Not NULL, " & _
                              "RulesFound INT Not NULL)"

            adoDatabase.ExecuteNonQuery(strSQL)

            adoDatabase.Close()
            adoDatabase.Dispose()
            Exit Sub

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try
    End Sub

    ''' <summary>
    ''' Shared, so it needs no instance state. It runs on the caller's already-open connection and
    ''' does not open, close or drop anything. The table name is sUniqueID &amp; sTable, used as
    ''' given.
    ''' </summary>
    Public Shared Sub CreateGAGenesTable(ByVal oConn As CADOConnection,
                                         ByVal sUniqueID As String,
                                         ByVal sTable As String,
                                         ByVal bGenes As Boolean)
        Dim sProcName As String = ""

        Try

            Dim strSQL As String
            ' These nine columns describe each numbered gene and are present in both forms of the
            ' table. Number is the primary key added at the end.
            strSQL = "CREATE TABLE [" & sUniqueID & sTable & "] ([Number]             INT NOT NULL, " &
                        "[Measurement]         TEXT(255) NOT NULL, " &
                        "[Symbol]              TEXT(255) NOT NULL, " &
                        "[Timeframe]           INT NOT NULL, " &
                        "[Dynamic]             BIT NOT NULL, " &
                        "[Tolerance]           INT NOT NULL, " &
                        "[Signal]              INT NOT NULL, " &
                        "[Type]				  INT NOT NULL, " &
                        "[Req]				  BIT NOT NULL, "

            ' When bGenes is True, preservation, frequency-domain, disabled, usage and the
            ' long/short delta and standard-deviation columns are added. Without it the table
            ' holds only the descriptive columns.
            If bGenes Then
                strSQL = strSQL & "[PreserveGeneLong]	 BIT NOT NULL, " &
                                  "[PreserveGeneShort]		 BIT NOT NULL, " &
                                  "[FrequencyDomain]        BIT NOT NULL, " &
                                  "[FDFormula]				 TEXT(255) NOT NULL, " &
                                  "[FDParent]               INT NOT NULL, " &
                                  "[DisabledLong]			 BIT NOT NULL, " &
                                  "[DisabledShort]			 BIT NOT NULL, " &
                                  "[IterationsLong]		 INT NOT NULL, " &
                                  "[IterationsShort]		 INT NOT NULL, " &
                                  "[UsedLong]               INT NOT NULL, " &
                                  "[UsedShort]              INT NOT NULL, " &
                                  "[RemovedLong]            INT NOT NULL, " &
                                  "[RemovedShort]           INT NOT NULL, " &
                                  "[DeltaFitnessLong]      FLOAT NOT NULL, " &
                                  "[DeltaFitnessShort]     FLOAT NOT NULL, " &
                                  "[StDevLong]             FLOAT NOT NULL, " &
                                  "[StDevShort]            FLOAT NOT NULL, " &
                                  "[DeltaPPTLong]          FLOAT NOT NULL, " &
                                  "[DeltaPPTShort]         FLOAT NOT NULL, " &
                                  "[StdevPPTLong]          FLOAT NOT NULL, " &
                                  "[StdevPPTShort]         FLOAT NOT NULL, " &
                                  "[DeltaHRLong]           FLOAT NOT NULL, " &
                                  "[DeltaHRShort]          FLOAT NOT NULL, " &
                                  "[StdevHRLong]           FLOAT NOT NULL, " &
                                  "[StdevHRShort]          FLOAT NOT NULL, " &
                                  "[DeltaECLong]           FLOAT NOT NULL, " &
                                  "[DeltaECShort]          FLOAT NOT NULL, " &
                                  "[StdevECLong]           FLOAT NOT NULL, " &
                                  "[StdevECShort]          FLOAT NOT NULL, "
            End If

            ' Every column fragment above ends in ", ", so the key clause closes the list
            ' correctly in both forms.
            strSQL = strSQL & "Primary Key ([Number]))"
            oConn.ExecuteNonQuery(strSQL)

            Exit Sub

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Recreates the long or short grid table, holding one row of bound values per ID and Type; in
    ''' dynamic mode it holds one row per ID, Type and date.
    ''' </summary>
    Public Sub CreateGridTable(ByVal bLong As Boolean)
        Dim sProcName As String = ""

        Try
            Dim nBound As Integer
            Dim strSQLCreate As String
            Dim adoDatabase As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            Dim strTable As String = SQLFixup(msName) & If(bLong,
                                                               LONG_GRID_TABLE,
                                                               SHORT_GRID_TABLE)
            adoDatabase.Open()

            ' DeleteGridTable receives this open connection, so the drop and the create share one
            ' session.
            DeleteGridTable(adoDatabase, bLong)

            strSQLCreate = "CREATE TABLE [" & strTable & "] (ID INT "

            ' As in the other dynamic tables, ID drops its primary key in dynamic mode so it can
            ' recur under different dates.
            If Not mbDynamic Then
                strSQLCreate = strSQLCreate & "PRIMARY KEY "
            End If
            strSQLCreate = strSQLCreate & "Not NULL, Type INT Not NULL"
            If mbDynamic Then
                strSQLCreate = strSQLCreate & ", [DATE] DATE Not NULL"
            End If

            ' This adds one fewer bound column than mnDiscretization. For example, 4 gives Bound0,
            ' Bound1 and Bound2, while 1 or less adds no bound columns at all.
            For nBound = 0 To mnDiscretization - 2
                strSQLCreate = strSQLCreate & ", Bound" & nBound & " FLOAT Not NULL"
            Next
            strSQLCreate = strSQLCreate & ")"
            adoDatabase.ExecuteNonQuery(strSQLCreate)

            adoDatabase.Close()
            adoDatabase.Dispose()

            adoDatabase = Nothing

            Exit Sub

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try
    End Sub

    ''' <summary>
    ''' Builds the long or short rules table, which stores fitness and performance figures plus one
    ''' INT column per gene. Unless bAlwaysDeleteExistingTable is True, an existing table is kept
    ''' untouched.
    ''' </summary>
    Public Sub CreateRulesTable(ByVal bLong As Boolean, ByVal nGenes As Integer, ByVal bAlwaysDeleteExistingTable As Boolean)
        Dim sProcName As String = ""


        Try
            Dim nGene As Integer
            Dim nTableNbr As Integer
            Dim strSQL As String
            Dim strRulesTable As String

            ' Here SQLFixup is applied to the whole name including the suffix, whereas the other
            ' tables apply it only to msName.
            strRulesTable = SQLFixup(msName & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE))
            Using adoDatabase As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                adoDatabase.Open()

                ' The existence check is made once, before any drop. The Using block disposes the
                ' connection on every exit path.
                Dim bTableExists As Boolean = adoDatabase.TableExists(strRulesTable)

                ' The table is rebuilt when the caller forces it or when none exists yet. The two
                ' False flags passed to DeleteRulesTable are fixed for this path.
                If bAlwaysDeleteExistingTable Or Not bTableExists Then

                    DeleteRulesTable(adoDatabase, bLong, False, False)

                    strSQL = "CREATE TABLE [" & strRulesTable & "] " & "(ID INT "
                    If Not mbDynamic Then
                        strSQL = strSQL & "PRIMARY KEY "
                    End If
                    ' In dynamic mode each rule row also carries DATE and StartDate, and ID has no
                    ' key, so the same ID may appear under several dates.
                    strSQL = strSQL & "Not NULL, "
                    If mbDynamic Then
                        strSQL = strSQL & "[DATE] DATE Not NULL, " &
                                          "StartDate DATE Not NULL, "
                    End If
                    strSQL = strSQL & "Fitness FLOAT Not NULL," &
                                      "Hits INT Not NULL, " &
                                      "StDeviation FLOAT Not NULL," &
                                      "Profit FLOAT Not NULL, " &
                                      "APR FLOAT Not NULL, " &
                                      "SNR FLOAT Not NULL, " &
                                      "WildersRisk FLOAT Not NULL," &
                                      "HitRate FLOAT Not NULL, " &
                                      "AvgBarsInTrade FLOAT Not NULL, " &
                                      "Excursion FLOAT Not NULL, " &
                                      "NumActiveGenes INT Not NULL, " &
                                      "Uniqueness FLOAT Not NULL"

                    ' The main rules table holds Gene1 through Gene(min(nGenes,
                    ' MAX_GENES_PER_TABLE)), numbered from 1 although the loop runs from 0.
                    For nGene = 0 To System.Math.Min(nGenes, MAX_GENES_PER_TABLE) - 1
                        strSQL = strSQL & ", Gene" & (nGene + 1) & " INT Not NULL"
                    Next
                    strSQL = strSQL & ")"

                    adoDatabase.ExecuteNonQuery(strSQL)

                    ' The uniqueness index is built only for 1 to 8 genes and spans every gene
                    ' column, led by Date in dynamic mode. For nGenes = 3 in dynamic mode it is
                    ' "([Date], Gene1, Gene2, Gene3)", so the same gene combination cannot be
                    ' stored twice for one date.
                    If nGenes < 9 And nGenes > 0 Then
                        strSQL = "CREATE UNIQUE INDEX UniqueGenes ON [" & strRulesTable & "] ("
                        If mbDynamic Then
                            strSQL = strSQL & "[Date], "
                        End If
                        For nGene = 0 To nGenes - 1
                            strSQL = strSQL & "Gene" & nGene + 1
                            ' The comma goes between names only, so the last gene closes the
                            ' column list cleanly.
                            If nGene < nGenes - 1 Then
                                strSQL = strSQL & ", "
                            End If
                        Next
                        strSQL = strSQL & ")"
                        adoDatabase.ExecuteNonQuery(strSQL)
                    End If

                    ' Continuation tables are named strRulesTable & "2", "3" and so on. They
                    ' follow the same gene-slicing rule as CreateDataTable: table n holds genes
                    ' (n-1)*M+1 through min(nGenes, n*M).
                    nTableNbr = 2
                    Do While (nGenes > (nTableNbr - 1) * MAX_GENES_PER_TABLE)
                        strSQL = "CREATE TABLE [" & strRulesTable & nTableNbr.ToString & "] "
                        strSQL = strSQL & "([ID] INT "
                        If Not mbDynamic Then
                            strSQL = strSQL & "PRIMARY KEY "
                        End If
                        strSQL = strSQL & "Not NULL"
                        If mbDynamic Then
                            strSQL = strSQL & ", [DATE] DATE Not NULL "
                        End If
                        ' Continuation tables repeat ID, plus DATE in dynamic mode, so their rows
                        ' line up with the main rules table. The gene columns keep their global
                        ' numbers rather than restarting at 1.
                        For nGene = ((nTableNbr - 1) * MAX_GENES_PER_TABLE) + 1 To System.Math.Min(nGenes, nTableNbr * MAX_GENES_PER_TABLE)
                            strSQL = strSQL & ", [Gene" & nGene & "] INT Not NULL"
                        Next
                        strSQL = strSQL & ")"
                        adoDatabase.ExecuteNonQuery(strSQL)

                        nTableNbr += 1
                    Loop
                End If

                adoDatabase.Close()

            End Using


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

    ''' <summary>
    ''' Recreates the long or short per-gene statistics table, holding rule counts, hits, fitness
    ''' and performance averages for each gene.
    ''' </summary>
    Public Sub CreateStatsTable(ByVal bLong As Boolean)
        Dim sProcName As String = ""

        Try
            Dim strSQL As String
            Dim adoDatabase As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            Dim strTable As String = SQLFixup(msName) & If(bLong,
                                                               LONG_STATS_TABLE,
                                                               SHORT_STATS_TABLE)

            adoDatabase.Open()

            ' The old stats table is dropped on this connection before the CREATE, so reruns
            ' replace it.
            DeleteStatsTable(adoDatabase, bLong)

            ' In static mode Gene is the primary key, which allows one row per gene. In dynamic
            ' mode the key is dropped and DATE added, and uniqueness comes from the index below.
            strSQL = "CREATE TABLE [" & strTable & "] ([Gene] INT "
            If Not mbDynamic Then
                strSQL = strSQL & "PRIMARY KEY "
            End If
            strSQL = strSQL & "Not NULL, "
            If mbDynamic Then
                strSQL = strSQL & "[DATE] DATE Not NULL, "
            End If
            strSQL = strSQL & "[NumRules] INT Not NULL, "
            strSQL = strSQL & "[Hits] FLOAT Not NULL, "
            strSQL = strSQL & "[Fitness] FLOAT Not NULL, "
            strSQL = strSQL & "[StDeviation] FLOAT Not NULL, "
            strSQL = strSQL & "[PPT] FLOAT Not NULL, "
            strSQL = strSQL & "[HitRate] FLOAT Not NULL, "
            strSQL = strSQL & "[APR] FLOAT Not NULL, "
            strSQL = strSQL & "[SNR] FLOAT Not NULL, "
            strSQL = strSQL & "[WildersRisk] FLOAT Not NULL, "
            strSQL = strSQL & "[Excursion] FLOAT Not NULL, "
            strSQL = strSQL & "[BarsInTrade] FLOAT Not NULL, "
            strSQL = strSQL & "[Uniqueness] FLOAT Not NULL, "
            strSQL = strSQL & "[Usage] FLOAT Not NULL"
            strSQL = strSQL & ")"
            adoDatabase.ExecuteNonQuery(strSQL)

            ' The unique (Gene, Date) index enforces one stats row per gene per date, taking the
            ' place of the primary key dropped in dynamic mode.
            If mbDynamic Then
                strSQL = "CREATE UNIQUE INDEX UniqueStats ON [" & strTable & "] (Gene, [Date])"
                adoDatabase.ExecuteNonQuery(strSQL)
            End If

            adoDatabase.Close()
            adoDatabase.Dispose()
            Exit Sub

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try
    End Sub
    ''' <summary>
    ''' Recreates the long or short table recording, for each gene, whether it is disabled; in
    ''' dynamic mode it records this per gene and date.
    ''' </summary>
    Public Sub CreateDisabledGenesTable(ByVal bLong As Boolean)
        Dim sProcName As String = ""

        Try
            Dim strSQL As String
            Dim adoDatabase As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            Dim strTable As String = SQLFixup(msName) & If(bLong,
                                                               LONG_DISABLEDGENES_TABLE,
                                                               SHORT_DISABLEDGENES_TABLE)

            adoDatabase.Open()

            DeleteDisabledGenesTable(adoDatabase, bLong)

            strSQL = "CREATE TABLE [" & strTable & "] ([Gene] INT "
            If Not mbDynamic Then
                strSQL = strSQL & "PRIMARY KEY "
            End If
            strSQL = strSQL & "Not NULL, "
            If mbDynamic Then
                strSQL = strSQL & "[DATE] DATE Not NULL, "
            End If
            ' Disabled is the only payload column. The key rules match CreateStatsTable: a primary
            ' key on Gene in static mode, and a unique (Gene, Date) index in dynamic mode.
            strSQL = strSQL & "[Disabled] BIT Not NULL"
            strSQL = strSQL & ")"
            adoDatabase.ExecuteNonQuery(strSQL)

            If mbDynamic Then
                strSQL = "CREATE UNIQUE INDEX UniqueDisabled ON [" & strTable & "] (Gene, [Date])"
                adoDatabase.ExecuteNonQuery(strSQL)
            End If

            adoDatabase.Close()
            adoDatabase.Dispose()

            Exit Sub

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

        End Try
    End Sub


    ''' <summary>
    ''' Checks if a rule has been found already
    ''' </summary>
    Private Function IsNewRule(ByVal nCount As Integer, ByVal tCandidate As CChromosome) As Boolean
        ' Returns True unless one of the first nCount entries of matGoodRules matches tCandidate.
        ' With no array or nCount = 0 the loop is skipped and the rule counts as new.
        Dim nIndex As Integer
        Dim bIsNewRule As Boolean

        If matGoodRules Is Nothing Then
            bIsNewRule = True
        Else
            bIsNewRule = True
            For nIndex = 0 To nCount - 1
                ' The result of CompareTo is used as a Boolean, and a True result counts as a
                ' match. The scan stops at the first match.
                If matGoodRules(nIndex).CompareTo(tCandidate) Then
                    bIsNewRule = False
                    Exit For

                End If
            Next nIndex
        End If
        Return bIsNewRule
    End Function
    ''' <summary>
    ''' Persists only the rules appended to matGoodRules since the last save, tracked through
    ''' mnRulesFound, and creates the rules table on the first save in static mode.
    ''' </summary>
    Public Sub SaveNewRules(ByVal bLong As Boolean,
                            ByVal nNumGenes As Integer,
                            ByVal dEndDate As DateTime,
                            ByVal dStartDate As DateTime,
                            ByVal bFirstIteration As Boolean,
                            ByVal colGenes As Collection)
        Dim sProcName As String = ""

        Try
            ' Nothing is written unless the array has grown past the count already saved. For
            ' example, with mnRulesFound = 5 and 8 rules, entries 5 to 7 are new.
            If matGoodRules.Length > mnRulesFound Then
                If mnRulesFound = 0 Then
                    ' The table is made only on the first save and only in static mode. Passing
                    ' Not mbAutoInputs means an existing table is dropped and rebuilt unless
                    ' automatic inputs are on, in which case it is kept if present.
                    If Not mbDynamic Then
                        CreateRulesTable(bLong, nNumGenes, Not mbAutoInputs)
                    End If
                End If

                ' mnRulesFound is passed as the start position, so SaveRules receives where the
                ' unsaved part of matGoodRules begins.
                SaveRules(bLong, matGoodRules, mnRulesFound, nNumGenes, dEndDate, dStartDate, bFirstIteration)
                ' The counter moves up to the array length only after SaveRules returns. If saving
                ' throws, the count stays put and the same rules are offered again on the next
                ' call.
                mnRulesFound = matGoodRules.Length
            End If

            Exit Sub

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
        End Try
    End Sub

End Class
