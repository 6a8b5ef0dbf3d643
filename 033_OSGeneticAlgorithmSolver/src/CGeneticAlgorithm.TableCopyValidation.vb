' Writes in-memory DataTables into the strategy's Jet database, checks the schema of tables that
' already exist there, and exposes the solver's settings as properties. CopyKBs first has a
' Create*Table helper build each destination table, then sends the rows through
' CADOConnection.Update together with a SELECT naming that table. ValidateGATables takes the
' presence flags from CheckKBs and CheckGridTable, then checks column types, primary keys and
' column counts, and raises an error if any check fails. Both methods open their own connection to
' msPath and build every table name from msName, so those fields must be set before either is
' called. The properties read and write the m-prefixed fields that the rest of the class shares;
' mnDiscretization and mbDynamic decide which grid, rules and info columns ValidateGATables
' expects.
Imports System.ServiceModel
Imports EldeLin
Imports EldeLin.Trace
Imports OSUtility.CTableUtils
Imports OSVBA.VBAUtils

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Copies every supplied table, long (L) and short (S) side, into the database named by msPath.
    ''' Any argument that is Nothing is skipped, and so is its Create*Table call. nGenesLong and
    ''' nGenesShort are used only to size the rules tables built by CreateRulesTable, and only when
    ''' the matching rules array is non-empty.
    ''' </summary>
    Public Sub CopyKBs( _
        ByVal adtRulesL() As DataTable, _
        ByVal adtRulesS() As DataTable, _
        ByVal dtInfoL As DataTable, _
        ByVal dtInfoS As DataTable, _
        ByVal dtGridL As DataTable, _
        ByVal dtGridS As DataTable, _
        ByVal dtStatsL As DataTable, _
        ByVal dtStatsS As DataTable, _
        ByVal dtDisabledGenesL As DataTable, _
        ByVal dtDisabledGenesS As DataTable, _
        ByVal dtSymbols As DataTable, _
        ByVal dtGroups As DataTable, _
        ByVal nGenesLong As Integer, _
        ByVal nGenesShort As Integer _
    )
        Const sPROC_NAME As String = "CopyKBs"

        ' Passed to FilterNativeException in the Catch filter, and its contents are appended to
        ' the stack text that LogError records.
        Dim sNativeStack As String = String.Empty
        Try
            Dim sSQL As String
            Dim dt As DataTable = Nothing
            Dim i As Integer


            ' A single connection serves every Update call below and is disposed once at the end
            ' of the Try block. Its Data Source is msPath.
            Dim cn As New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            ' A rules array that is Nothing and one with zero elements are treated the same: no
            ' table is created and nothing is written.
            If Not (adtRulesL Is Nothing) Then
                If adtRulesL.Length > 0 Then

                    'create columns in design
                    CreateRulesTable(True, nGenesLong, True)

                    ' The loop runs from 1 so the suffix can be built from i. The first table gets
                    ' no suffix and later ones get their index; with three arrays the targets are
                    ' msName & LONG_RULES_TABLE, then the same name with "2", then with "3". Array
                    ' element i - 1 goes to target i.
                    For i = 1 To adtRulesL.Length
                        sSQL = "SELECT * FROM [" & msName & LONG_RULES_TABLE & (If(i > 1, i.ToString(), "")) & "] ORDER BY ID ASC"
                        ' CopyAdd turns the source table into the DataTable that Update writes.
                        ' The long-side table is passed as it stands.
                        dt = OSUtility.CADOConnection.CopyAdd(adtRulesL(i - 1))

                        ' Update gets the rows together with the SELECT, which names the
                        ' destination table and orders it by ID.
                        cn.Update(dt, sSQL)
                    Next
                End If
            End If

            If Not (adtRulesS Is Nothing) Then
                If adtRulesS.Length > 0 Then

                    'create columns in design
                    CreateRulesTable(False, nGenesShort, True)

                    ' Uses the same numbering as the long side: the first short rules table has no
                    ' suffix and later ones get their index i.
                    For i = 1 To adtRulesS.Length
                        sSQL = "SELECT * FROM [" & msName & SHORT_RULES_TABLE & (If(i > 1, i.ToString(), "")) & "] ORDER BY ID ASC"
                        ' The short-side table is passed as DataTable.Copy, so CopyAdd works on a
                        ' separate copy rather than on the caller's table.
                        dt = OSUtility.CADOConnection.CopyAdd(adtRulesS(i - 1).Copy)

                        cn.Update(dt, sSQL)
                    Next
                End If
            End If

            If Not (dtInfoL Is Nothing) Then

                ' The info table is created before Update so the destination exists, with its
                ' columns, when the rows are written.
                CreateInfoTable(True)

                ' The table name here is the literal suffix "_Info-L" and the rows are ordered by
                ' Iteration, the column that ValidateGATables later checks as the info table's
                ' key.
                sSQL = "SELECT * FROM [" & msName & "_Info-L] ORDER BY Iteration ASC"
                dt = OSUtility.CADOConnection.CopyAdd(dtInfoL)

                cn.Update(dt, sSQL)
            End If

            If Not (dtInfoS Is Nothing) Then

                CreateInfoTable(False)

                sSQL = "SELECT * FROM [" & msName & "_Info-S] ORDER BY Iteration ASC"
                dt = OSUtility.CADOConnection.CopyAdd(dtInfoS)

                cn.Update(dt, sSQL)
            End If

            ' Grid tables follow the same create-then-update pattern; True selects the long side
            ' in CreateGridTable.
            If Not (dtGridL Is Nothing) Then

                CreateGridTable(True)

                sSQL = "SELECT * FROM [" & msName & "_Grid-L] ORDER BY ID ASC"
                dt = OSUtility.CADOConnection.CopyAdd(dtGridL)

                cn.Update(dt, sSQL)
            End If

            If Not (dtGridS Is Nothing) Then

                CreateGridTable(False)

                sSQL = "SELECT * FROM [" & msName & "_Grid-S] ORDER BY ID ASC"
                dt = OSUtility.CADOConnection.CopyAdd(dtGridS)

                cn.Update(dt, sSQL)
            End If

            ' Stats and disabled-gene tables are written in Gene order. As with the other tables,
            ' each side is handled only when its DataTable is not Nothing.
            If Not (dtStatsL Is Nothing) Then

                CreateStatsTable(True)

                sSQL = "SELECT * FROM [" & msName & "_Stats-L] ORDER BY Gene ASC"
                dt = OSUtility.CADOConnection.CopyAdd(dtStatsL)

                cn.Update(dt, sSQL)
            End If

            If Not (dtStatsS Is Nothing) Then

                CreateStatsTable(False)

                sSQL = "SELECT * FROM [" & msName & "_Stats-S] ORDER BY Gene ASC"
                dt = OSUtility.CADOConnection.CopyAdd(dtStatsS)

                cn.Update(dt, sSQL)
            End If

            If Not (dtDisabledGenesL Is Nothing) Then

                CreateDisabledGenesTable(True)

                sSQL = "SELECT * FROM [" & msName & "_DisabledGenes-L] ORDER BY Gene ASC"
                dt = OSUtility.CADOConnection.CopyAdd(dtDisabledGenesL)

                cn.Update(dt, sSQL)
            End If

            If Not (dtDisabledGenesS Is Nothing) Then

                CreateDisabledGenesTable(False)

                sSQL = "SELECT * FROM [" & msName & "_DisabledGenes-S] ORDER BY Gene ASC"
                dt = OSUtility.CADOConnection.CopyAdd(dtDisabledGenesS)

                cn.Update(dt, sSQL)
            End If

            ' The symbols and groups tables have no long/short pair; there is one of each, named
            ' from msName alone.
            If Not (dtSymbols Is Nothing) Then

                'create columns in design
                CreateSymbolsTable()

                sSQL = "SELECT * FROM [" & msName & "_Symbols] ORDER BY ID ASC"
                dt = OSUtility.CADOConnection.CopyAdd(dtSymbols)
                cn.Update(dt, sSQL)
            End If

            If Not (dtGroups Is Nothing) Then
                'create columns in design
                CreateGroupsTable()

                sSQL = "SELECT * FROM [" & msName & "_Groups] ORDER BY ID ASC"
                dt = OSUtility.CADOConnection.CopyAdd(dtGroups)

                cn.Update(dt, sSQL)
            End If

            ' dt holds only the table from the last Update that ran. It stays Nothing when every
            ' input was Nothing or empty, and then nothing is disposed.
            If Not (dt Is Nothing) Then
                dt.Dispose()
                dt = Nothing
            End If

            cn.Dispose()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the schema of the existing strategy tables. nGenes sizes the expected gene columns of
    ''' the data table, while nLongGenes and nShortGenes size those of the long and short rules
    ''' tables. Each count is capped at MAX_GENES_PER_TABLE, and tables that CheckKBs or
    ''' CheckGridTable report as absent are not checked.
    ''' </summary>
    Public Sub ValidateGATables(ByVal nGenes As Integer, ByVal nLongGenes As Integer, ByVal nShortGenes As Integer)
        Const sPROC_NAME As String = "ValidateGATables"

        Dim sNativeStack As String = String.Empty
        ' Declared outside the Try block so that the Finally block can still dispose the
        ' connection when a check throws part way through.
        Dim cn As OSUtility.CADOConnection = Nothing
        Try
            Dim bIsOK As Boolean
            Dim bHasL As Boolean
            Dim bHasS As Boolean
            Dim bHasL_Grid As Boolean
            Dim bHasS_Grid As Boolean
            Dim bDynamic As Boolean
            Dim i As Integer, nLen As Integer

            ' bIsOK starts True and each check is combined into it with AndAlso. After the first
            ' failure the remaining checks are short-circuited and send no further queries.
            bIsOK = True

            cn = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            'check for existence of tables
            Call CheckKBs(bHasL, bHasS, bDynamic)
            bHasL_Grid = CheckGridTable(True)
            bHasS_Grid = CheckGridTable(False)

            ' Opened once here, so that every FieldTypeCheck, PrimaryKeyCheck and NumFieldCheck
            ' below runs on the same open connection.
            cn.Open()

            'MAIN TABLES
            If bDynamic Then
                ' The data table's float columns may be stored as Single or Double. ProfitLong is
                ' probed: if it is not Single but is Double, every float column below is checked
                ' as Double. If it is neither, nDouble stays Single and the ProfitLong check in
                ' the chain fails. This section is gated on the local bDynamic returned by
                ' CheckKBs, while the sections below test the field mbDynamic.
                Dim nDouble As OleDb.OleDbType = OleDb.OleDbType.Single
                If cn.FieldTypeCheck(msName & DATA_TABLE, "ProfitLong", OleDb.OleDbType.Single, 0, True, False, Nothing) = False Then
                    If cn.FieldTypeCheck(msName & DATA_TABLE, "ProfitLong", OleDb.OleDbType.Double, 0, True, False, Nothing) Then
                        nDouble = OleDb.OleDbType.Double
                    End If
                End If
                ' Fixed columns of the data table. Symbol is the only column checked with a size,
                ' 255. The checks are chained in one expression, so the first mismatch ends the
                ' chain.
                bIsOK = bIsOK _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "Rec", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "Symbol", OleDb.OleDbType.WChar, 255, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "Date", OleDb.OleDbType.Date, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "BarsInTradeLong", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "ProfitLong", nDouble, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "APRLong", nDouble, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "SNRLong", nDouble, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "WildersRiskLong", nDouble, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "ExcursionLong", nDouble, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "VBATargetLong", nDouble, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "BarsInTradeShort", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "ProfitShort", nDouble, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "APRShort", nDouble, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "SNRShort", nDouble, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "WildersRiskShort", nDouble, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "ExcursionShort", nDouble, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "VBATargetShort", nDouble, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "SignalType", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "FilterLong", OleDb.OleDbType.Boolean, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "FilterShort", OleDb.OleDbType.Boolean, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "FilterIndexLong", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "FilterIndexShort", OleDb.OleDbType.Integer, 0, True, False, Nothing)
                ' Gene1 through GeneN are expected, with N equal to the smaller of nGenes and
                ' MAX_GENES_PER_TABLE. Gene columns beyond the cap are not checked, and an nGenes
                ' of zero or less checks none.
                nLen = Math.Min(nGenes, MAX_GENES_PER_TABLE)
                For i = 1 To nLen
                    bIsOK = bIsOK _
                        AndAlso cn.FieldTypeCheck(msName & DATA_TABLE, "Gene" & i, nDouble, 0, True, False, Nothing)
                Next i
                ' The data table must be keyed on Rec alone.
                bIsOK = bIsOK _
                    AndAlso cn.PrimaryKeyCheck(msName & DATA_TABLE, New String() {"Rec"})
            End If

            ' Expected long grid columns: ID, Type, Date only when mbDynamic is set, and Bound0 up
            ' to Bound(mnDiscretization - 2).
            If bHasL_Grid Then
                bIsOK = bIsOK _
                    AndAlso cn.FieldTypeCheck(msName & LONG_GRID_TABLE, "ID", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_GRID_TABLE, "Type", OleDb.OleDbType.Integer, 0, True, False, Nothing)
                If mbDynamic Then
                    bIsOK = bIsOK _
                        AndAlso cn.FieldTypeCheck(msName & LONG_GRID_TABLE, "Date", OleDb.OleDbType.Date, 0, True, False, Nothing)
                End If
                ' Gives mnDiscretization - 1 bound columns; with mnDiscretization = 5 these are
                ' Bound0 to Bound3. A discretization of 1 or less checks no Bound column.
                For i = 0 To mnDiscretization - 2
                    bIsOK = bIsOK _
                        AndAlso cn.FieldTypeCheck(msName & LONG_GRID_TABLE, "Bound" & i, OleDb.OleDbType.Double, 0, True, False, Nothing)
                Next i
                ' The primary key on ID is required only for non-dynamic strategies; dynamic grids
                ' are not key-checked.
                If mbDynamic = False Then
                    bIsOK = bIsOK _
                        AndAlso cn.PrimaryKeyCheck(msName & LONG_GRID_TABLE, New String() {"ID"})
                End If
                ' Expected column count is the bounds plus ID and Type. With mnDiscretization = 5
                ' that gives 4 + 2 = 6, or 7 when the Date column is added for dynamic strategies.
                nLen = mnDiscretization - 1 + 2
                If mbDynamic Then
                    nLen += 1
                End If
                bIsOK = bIsOK _
                    AndAlso cn.NumFieldCheck(msName & LONG_GRID_TABLE, nLen)
            End If

            ' The short grid check mirrors the long grid exactly, with the same column names, key
            ' rule and count formula.
            If bHasS_Grid Then
                bIsOK = bIsOK _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_GRID_TABLE, "ID", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_GRID_TABLE, "Type", OleDb.OleDbType.Integer, 0, True, False, Nothing)
                If mbDynamic Then
                    bIsOK = bIsOK _
                        AndAlso cn.FieldTypeCheck(msName & SHORT_GRID_TABLE, "Date", OleDb.OleDbType.Date, 0, True, False, Nothing)
                End If
                For i = 0 To mnDiscretization - 2
                    bIsOK = bIsOK _
                        AndAlso cn.FieldTypeCheck(msName & SHORT_GRID_TABLE, "Bound" & i, OleDb.OleDbType.Double, 0, True, False, Nothing)
                Next i
                If mbDynamic = False Then
                    bIsOK = bIsOK _
                        AndAlso cn.PrimaryKeyCheck(msName & SHORT_GRID_TABLE, New String() {"ID"})
                End If
                nLen = mnDiscretization - 1 + 2
                If mbDynamic Then
                    nLen += 1
                End If
                bIsOK = bIsOK _
                    AndAlso cn.NumFieldCheck(msName & SHORT_GRID_TABLE, nLen)
            End If

            'RULES
            'LONG
            If bHasL Then
                ' Thirteen fixed rule columns are checked, from ID to Uniqueness; Gene columns in
                ' the rules tables are Integer, not float.
                bIsOK = bIsOK _
                    AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "ID", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "Fitness", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "Hits", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "StDeviation", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "Profit", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "APR", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "SNR", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "WildersRisk", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "HitRate", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "AvgBarsInTrade", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "Excursion", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "NumActiveGenes", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "Uniqueness", OleDb.OleDbType.Double, 0, True, False, Nothing)
                ' Dynamic strategies carry two extra date columns on rules tables, Date and
                ' StartDate; both are included in the column count below.
                If mbDynamic Then
                    bIsOK = bIsOK _
                        AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "Date", OleDb.OleDbType.Date, 0, True, False, Nothing)
                    bIsOK = bIsOK _
                        AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "StartDate", OleDb.OleDbType.Date, 0, True, False, Nothing)
                End If
                ' As in the data table, only gene columns up to MAX_GENES_PER_TABLE are expected.
                nLen = Math.Min(nLongGenes, MAX_GENES_PER_TABLE)
                For i = 1 To nLen
                    bIsOK = bIsOK _
                        AndAlso cn.FieldTypeCheck(msName & LONG_RULES_TABLE, "Gene" & i, OleDb.OleDbType.Integer, 0, True, False, Nothing)
                Next i
                If mbDynamic = False Then
                    bIsOK = bIsOK _
                        AndAlso cn.PrimaryKeyCheck(msName & LONG_RULES_TABLE, New String() {"ID"})
                End If
                ' Column count is the capped genes plus the 13 fixed columns written as 11 + 2.
                ' With nLongGenes = 20 this expects 33 columns, or 35 when Date and StartDate are
                ' added for dynamic strategies.
                nLen = Math.Min(nLongGenes, MAX_GENES_PER_TABLE) + 11 + 2
                If mbDynamic Then
                    nLen += 2
                End If
                bIsOK = bIsOK _
                    AndAlso cn.NumFieldCheck(msName & LONG_RULES_TABLE, nLen)

                ' The long info table is checked only inside the bHasL branch, so it is validated
                ' only when the long rules tables are reported present.
                bIsOK = bIsOK _
                    AndAlso cn.FieldTypeCheck(msName & LONG_INFO_TABLE, "Iteration", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_INFO_TABLE, "AvgFitness", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & LONG_INFO_TABLE, "RulesFound", OleDb.OleDbType.Integer, 0, True, False, Nothing)
                If mbDynamic Then
                    bIsOK = bIsOK _
                        AndAlso cn.FieldTypeCheck(msName & LONG_INFO_TABLE, "Date", OleDb.OleDbType.Date, 0, True, False, Nothing)
                End If
                If mbDynamic = False Then
                    bIsOK = bIsOK _
                        AndAlso cn.PrimaryKeyCheck(msName & LONG_INFO_TABLE, New String() {"Iteration"})
                End If
                ' Expected columns are Iteration, AvgFitness and RulesFound, plus Date for dynamic
                ' strategies, so the count is 3 or 4.
                nLen = 3
                If mbDynamic Then
                    nLen += 1
                End If
                bIsOK = bIsOK _
                    AndAlso cn.NumFieldCheck(msName & LONG_INFO_TABLE, nLen)
            End If

            'SHORT
            If bHasS Then
                ' The short rules and info checks repeat the long-side ones column for column
                ' against the SHORT_ table names.
                bIsOK = bIsOK _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "ID", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "Fitness", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "Hits", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "StDeviation", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "Profit", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "APR", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "SNR", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "WildersRisk", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "HitRate", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "AvgBarsInTrade", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "Excursion", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "NumActiveGenes", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "Uniqueness", OleDb.OleDbType.Double, 0, True, False, Nothing)
                If mbDynamic Then
                    bIsOK = bIsOK _
                        AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "Date", OleDb.OleDbType.Date, 0, True, False, Nothing)
                    bIsOK = bIsOK _
                        AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "StartDate", OleDb.OleDbType.Date, 0, True, False, Nothing)
                End If
                nLen = Math.Min(nShortGenes, MAX_GENES_PER_TABLE)
                For i = 1 To nLen
                    bIsOK = bIsOK _
                        AndAlso cn.FieldTypeCheck(msName & SHORT_RULES_TABLE, "Gene" & i, OleDb.OleDbType.Integer, 0, True, False, Nothing)
                Next i
                If mbDynamic = False Then
                    bIsOK = bIsOK _
                        AndAlso cn.PrimaryKeyCheck(msName & SHORT_RULES_TABLE, New String() {"ID"})
                End If
                nLen = Math.Min(nShortGenes, MAX_GENES_PER_TABLE) + 11 + 2
                If mbDynamic Then
                    nLen += 2
                End If
                ' This line uses And rather than AndAlso, so NumFieldCheck runs even when an
                ' earlier check has already failed. The resulting bIsOK value is the same either
                ' way.
                bIsOK = bIsOK _
                    And cn.NumFieldCheck(msName & SHORT_RULES_TABLE, nLen)

                bIsOK = bIsOK _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_INFO_TABLE, "Iteration", OleDb.OleDbType.Integer, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_INFO_TABLE, "AvgFitness", OleDb.OleDbType.Double, 0, True, False, Nothing) _
                    AndAlso cn.FieldTypeCheck(msName & SHORT_INFO_TABLE, "RulesFound", OleDb.OleDbType.Integer, 0, True, False, Nothing)
                If mbDynamic Then
                    bIsOK = bIsOK _
                        AndAlso cn.FieldTypeCheck(msName & SHORT_INFO_TABLE, "Date", OleDb.OleDbType.Date, 0, True, False, Nothing)
                End If
                If mbDynamic = False Then
                    bIsOK = bIsOK _
                        AndAlso cn.PrimaryKeyCheck(msName & SHORT_INFO_TABLE, New String() {"Iteration"})
                End If
                nLen = 3
                If mbDynamic Then
                    nLen += 1
                End If
                bIsOK = bIsOK _
                    AndAlso cn.NumFieldCheck(msName & SHORT_INFO_TABLE, nLen)
            End If

            ' The connection is closed here when every check completes without throwing, and is
            ' otherwise disposed in the Finally block.
            cn.Close()
            ' Setting cn to Nothing after Dispose keeps the Finally block from disposing the same
            ' connection a second time.
            cn.Dispose()
            cn = Nothing

            ' The schema result is raised only after the connection is released. Err.Raise throws
            ' inside the Try block, so the Catch filter then decides whether the error is logged
            ' and swallowed or passed to the caller.
            If bIsOK = False Then
                Err.Raise(-1, "CBlockGASignals.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        Finally
            ' cn is still set here only when an exception occurred before the normal close, so
            ' this is the cleanup path for a failed check.
            If Not (cn Is Nothing) Then
                cn.Dispose()
                cn = Nothing
            End If
        End Try
    End Sub

    'SUPPORT FOR MONITOR
    Public Property Name() As String
        Get
            Const sPROC_NAME As String = "Name"

            Dim sNativeStack As String = String.Empty
            Try
                ' Assigning to the property name sets the Get's return value. msName is the prefix
                ' of every table name built in CopyKBs and ValidateGATables, so changing it makes
                ' both methods work on different tables.
                Name = msName
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' Stored unchecked; an empty or changed name only takes effect on the next table
            ' operation.
            msName = Value
        End Set
    End Property

    Public Property Genes() As Short
        Get
            Const sPROC_NAME As String = "Genes"

            Dim sNativeStack As String = String.Empty
            Try
                ' Returns the gene count held in mnNumGenes as a Short; the getter only reads the
                ' field.
                Genes = mnNumGenes
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Short)
            ' No range check is made on the gene count.
            mnNumGenes = Value
        End Set
    End Property

    Public Property NoOfRules() As Short
        Get
            Const sPROC_NAME As String = "NoOfRules"

            Dim sNativeStack As String = String.Empty
            Try
                ' The Short setting held in mnNoOfRules; it is separate from NumRulesFound.
                NoOfRules = mnNoOfRules
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Short)
            mnNoOfRules = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only: mnRulesFound is set elsewhere in the class, and this property only reports it.
    ''' </summary>
    Public ReadOnly Property NumRulesFound() As Integer
        Get
            Const sPROC_NAME As String = "NumRulesFound"

            Dim sNativeStack As String = String.Empty
            Try
                NumRulesFound = mnRulesFound
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Property Discretization() As Short
        Get
            Const sPROC_NAME As String = "Discretization"

            Dim sNativeStack As String = String.Empty
            Try
                ' mnDiscretization is the same field that ValidateGATables uses to derive how many
                ' Bound columns each grid table should have.
                Discretization = mnDiscretization
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Short)
            ' Stored without validation; a value of 1 or less makes ValidateGATables expect no
            ' Bound columns and only 2 or 3 grid columns in total.
            mnDiscretization = Value
        End Set
    End Property

    Public Property Manual() As Boolean
        Get
            Const sPROC_NAME As String = "Manual"

            Dim sNativeStack As String = String.Empty
            Try
                ' Returns the flag held in mbManual; like the other getters it only reads the
                ' field, inside the shared logging wrapper.
                Manual = mbManual
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbManual = Value
        End Set
    End Property

    ''' <summary>
    ''' PopulationSize is a Short, so values above 32767 cannot be stored in it.
    ''' </summary>
    Public Property PopulationSize() As Short
        Get
            Const sPROC_NAME As String = "PopulationSize"

            Dim sNativeStack As String = String.Empty
            Try
                PopulationSize = mnPopulationSize
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Short)
            mnPopulationSize = Value
        End Set
    End Property

    ''' <summary>
    ''' Iterations and Reinitialize, below, are Integer settings wrapped in the same way: a logged
    ''' getter and a setter that assigns directly.
    ''' </summary>
    Public Property Iterations() As Integer
        Get
            Const sPROC_NAME As String = "Iterations"

            Dim sNativeStack As String = String.Empty
            Try
                Iterations = mnIterations
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnIterations = Value
        End Set
    End Property

    Public Property Reinitialize() As Integer
        Get
            Const sPROC_NAME As String = "Reinitialize"

            Dim sNativeStack As String = String.Empty
            Try
                Reinitialize = mnReinitialize
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' Stored unchecked, like the other setters here.
            mnReinitialize = Value
        End Set
    End Property

End Class
