' Persists the results of one long or short genetic-algorithm run into the Jet OLE DB database at
' msPath, in tables named from msName plus a direction suffix. SaveRules writes the kept rule
' chromosomes, spreading wide gene sets over numbered overflow tables; SaveGrid uses
' SaveGrid_SQLStatement to write one grid row per gene; SaveStats writes per-gene summary
' statistics and, when auto-disabling is on, a True/False row per gene into the disabled-genes
' table. CalculateFinalGeneStats reruns gene reduction over matGoodRules and writes each gene's
' averaged deletion effects to a CSV file. When mbDynamic is set, rows carry a date and the reads,
' deletes and updates here are limited to that date.
Imports System.IO
Imports System.Data.OleDb
Imports OSUtility.CFileUtils
Imports OSUtility.modDBUtils
Imports System.Xml.Serialization
Imports OSUtility
Imports EldeLin.modOTError

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Inserts each rule's metrics and genes into the rules table, one row per rule, with ID =
    ''' array index + 1. Genes beyond MAX_GENES_PER_TABLE go into tables named with a 2, 3, ...
    ''' suffix, keyed by the same ID (and date when dynamic), so a full rule has to be rebuilt by
    ''' joining those tables on ID.
    ''' </summary>
    Private Sub SaveRules(ByVal bLong As Boolean, ByVal atGoodRules() As CChromosome, ByVal nNumRecs As Integer, _
                                ByVal nGenes As Integer, ByVal dEndDate As Date, ByVal dStartDate As Date, _
                                ByVal bFirstIteration As Boolean)
        ' Only this table name goes through SQLFixup; the overflow table names below add a number
        ' to it.
        Dim sTableName As String = modDBUtils.SQLFixup(msName) & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)
        Dim nRuleIdx As Integer
        Dim nGeneIdx As Integer
        Dim sSQLGenes As String
        Dim sSQLGenes_Values As String
        Dim nTable As Integer
        Dim sSQL As String

        ' A null rule array writes nothing and never opens the database.
        If atGoodRules Is Nothing Then Exit Sub

        Using oDataConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oDataConn.Open()

            ' The column list is built once and reused for every rule, so its order must match the
            ' value order built per rule below: ID, optional dates, the twelve metrics, then the
            ' genes.
            sSQLGenes = "ID, "

            If mbDynamic Then
                sSQLGenes = sSQLGenes & "[DATE], StartDate, "
            End If

            sSQLGenes = sSQLGenes & "Fitness, Hits, StDeviation, Profit, APR, SNR, HitRate, AvgBarsInTrade, Excursion, "
            sSQLGenes = sSQLGenes & "WildersRisk, NumActiveGenes, Uniqueness"

            ' The main table holds at most MAX_GENES_PER_TABLE genes; any others are written in
            ' the overflow loop.
            For nGeneIdx = 0 To Math.Min(nGenes, MAX_GENES_PER_TABLE) - 1
                sSQLGenes = sSQLGenes & ", Gene" & nGeneIdx + 1
            Next

            ' Indexes below nNumRecs are always skipped, even on the first iteration when the loop
            ' starts at 0, so only rules from nNumRecs up to the end of the array are inserted;
            ' calling again with a larger nNumRecs appends only the new rules.
            For nRuleIdx = If(bFirstIteration, 0, nNumRecs) To UBound(atGoodRules)
                If nRuleIdx < nNumRecs Then
                    Continue For
                End If

                With atGoodRules(nRuleIdx)
                    ' ID is 1-based: the rule at index 0 gets ID 1, which the overflow rows reuse.
                    sSQLGenes_Values = NumericToUS(nRuleIdx + 1) & ", "

                    If mbDynamic Then
                        ' The end date fills [DATE] and the start date fills StartDate, matching
                        ' the column order set above.
                        sSQLGenes_Values = sSQLGenes_Values & "#" & DateFormatToUS(dEndDate) & "#, "
                        sSQLGenes_Values = sSQLGenes_Values & "#" & DateFormatToUS(dStartDate) & "#, "
                    End If

                    sSQLGenes_Values = sSQLGenes_Values & _
                                        NumericToUS(CSng(.Fitness)) & ", " & _
                                        NumericToUS(.Hits) & ", " & _
                                        NumericToUS(CSng(.StandardDeviation)) & ", " & _
                                        NumericToUS(CSng(.Profit)) & ", " & _
                                        NumericToUS(CSng(.APR)) & ", " & _
                                        NumericToUS(.SignalToNoiseRatio) & ", " & _
                                        NumericToUS(.HitRate) & ", " & _
                                        NumericToUS(.AvgBarsInTrade) & ", " & _
                                        NumericToUS(.Excursion) & ", " & _
                                        NumericToUS(.WildersRisk) & ", " & _
                                        NumericToUS(.NumActiveGenes) & ", " & _
                                        NumericToUS(.Uniqueness)

                    For nGeneIdx = 0 To Math.Min(nGenes, MAX_GENES_PER_TABLE) - 1
                        sSQLGenes_Values = sSQLGenes_Values & ", " & NumericToUS(.Genes(nGeneIdx))
                    Next

                    ' The table name is bracketed and the column list is explicit, so extra
                    ' columns in the table are left at their defaults.
                    sSQL = "INSERT INTO [" & sTableName & "] (" & sSQLGenes & ") VALUES(" & sSQLGenes_Values & ")"
                    oDataConn.ExecuteNonQuery(sSQL)

                    ' Table 2 holds genes M..2M-1 for a per-table limit M. With M = 100 and 250
                    ' genes, tables 2 and 3 are written (genes 100–199 and 200–249), and the loop
                    ' stops at table 4 because 250 is not greater than 300.
                    nTable = 2
                    Do While nGenes > ((nTable - 1) * MAX_GENES_PER_TABLE)
                        sSQL = "INSERT INTO [" & sTableName & nTable.ToString() & "] ([ID]"

                        If mbDynamic Then
                            sSQL = sSQL & ", [DATE]"
                        End If

                        ' The upper bound is clamped by nGenes, so the last table gets only the
                        ' remaining genes.
                        For nGeneIdx = (nTable - 1) * MAX_GENES_PER_TABLE To (Math.Min(nGenes, (nTable * MAX_GENES_PER_TABLE)) - 1)
                            sSQL = sSQL & ", [Gene" & nGeneIdx + 1 & "]"
                        Next

                        sSQL = sSQL & ") VALUES ("
                        ' Overflow rows get only the end date, not StartDate, matching the column
                        ' list built above.
                        sSQL = sSQL & NumericToUS(nRuleIdx + 1) & ", "

                        If mbDynamic Then
                            sSQL = sSQL & "#" & DateFormatToUS(dEndDate) & "#, "
                        End If

                        For nGeneIdx = (nTable - 1) * MAX_GENES_PER_TABLE To (Math.Min(nGenes, (nTable * MAX_GENES_PER_TABLE)) - 1)
                            sSQL = sSQL & NumericToUS(.Genes(nGeneIdx)) & ", "
                        Next

                        ' Drops the trailing ", " added after the last gene value before closing
                        ' the VALUES list.
                        sSQL = sSQL.Substring(0, sSQL.Length - 2) & ")"

                        oDataConn.ExecuteNonQuery(sSQL)

                        nTable += 1
                    Loop
                End With
            Next

            oDataConn.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Needs matGoodRules to be filled and returns at once unless mbGeneReduction_Analyze is set.
    ''' For each kept rule it runs GeneReduction on a copy and collects the delete effect of every
    ''' gene it reports as force-enabled. With both bReduction and bLog set, it writes one CSV row
    ''' per gene with usage count, deletion count and the mean and standard deviation of each
    ''' effect.
    ''' </summary>
    Public Sub CalculateFinalGeneStats(ByVal oCachedStats As SortedList(Of String, CChromosome), _
                                       ByVal nNumGenes As Integer, ByVal dEndDate As Date, _
                                       ByVal dStartDate As Date, ByVal oDataSet As CGADataSet, _
                                       ByVal abRequired As Boolean(), ByVal bLong As Boolean, _
                                       ByVal colGenes As Collection, ByVal bReduction As Boolean, _
                                       ByVal bLog As Boolean)
        Dim sError As String = String.Empty
        Try
            Dim abForceEnabled() As Boolean
            Dim abForceDisabled() As Boolean
            Dim aoDeleteEffects() As CDeleteEffect
            Dim bModified As Boolean
            Dim oGene As CChromosome
            Dim oGenes As SortedList(Of Integer, Integer)
            Dim sLogFile As String
            Dim fFitness As Double
            Dim fPPT As Double
            Dim fHR As Double
            Dim fEC As Double
            Dim fFitness_StDev As Double
            Dim fPPT_StDev As Double
            Dim fHR_StDev As Double
            Dim fEC_StDev As Double
            Dim typInput As TypeInput
            Dim nGeneIdx As Integer
            Dim oSW As StreamWriter
            Dim nDeleteEffectIdx As Integer
            Dim nColIdx As Integer

            oGenes = New SortedList(Of Integer, Integer)
            If mbGeneReduction_Analyze = False Then Exit Sub

            ' Usage counts and effect lists are rebuilt on every call, but manGeneDeleteCount is
            ' resized with Preserve so its earlier counts are kept and reported in the Removed
            ' column.
            ReDim manGeneUsedCount(nNumGenes - 1)
            ReDim Preserve manGeneDeleteCount(nNumGenes - 1)
            ReDim malistGeneDeleteEffect(nNumGenes - 1)

            ' These arrays are allocated once and reused for every rule; they are not cleared
            ' between rules here, so whatever GeneReduction leaves in them carries into the next
            ' pass.
            ReDim abForceEnabled(nNumGenes - 1)
            ReDim abForceDisabled(nNumGenes - 1)

            ReDim aoDeleteEffects(nNumGenes - 1)

            For nGeneIdx = 0 To matGoodRules.Length - 1
                ' GeneReduction works on a copy, so the rules in matGoodRules are left as they
                ' were.
                oGene = New CChromosome(matGoodRules(nGeneIdx))

                bModified = GeneReduction(oGene, oCachedStats, True, nNumGenes, dEndDate, dStartDate, oDataSet, _
                                          abRequired, False, abForceEnabled, abForceDisabled, aoDeleteEffects)

                ' Each force-enabled gene gets one count and one effect entry per rule, so a
                ' gene's list length always equals its used count, which the averaging below
                ' depends on.
                For nDeleteEffectIdx = 0 To nNumGenes - 1
                    If abForceEnabled(nDeleteEffectIdx) Then
                        manGeneUsedCount(nDeleteEffectIdx) += 1

                        If malistGeneDeleteEffect(nDeleteEffectIdx) Is Nothing Then
                            malistGeneDeleteEffect(nDeleteEffectIdx) = New List(Of CDeleteEffect)
                        End If

                        malistGeneDeleteEffect(nDeleteEffectIdx).Add(aoDeleteEffects(nDeleteEffectIdx))
                    End If
                Next
            Next

            If bReduction And bLog Then
                ' Maps a 1-based gene number to its position in colGenes, skipping the input that
                ' is this direction's signal. With items 1–4 where item 2 is the long signal, a
                ' long run gives {1→1, 2→3, 3→4}, so gene 0 reads item 1 and gene 1 reads item 3.
                For nColIdx = 1 To colGenes.Count
                    If CType(colGenes(nColIdx), TypeInput).nSignal <> If(bLong, enuAISignalType.enuLong, enuAISignalType.enuShort) Then
                        oGenes.Add(oGenes.Count + 1, nColIdx)
                    End If
                Next

                ' Writes to UserAppPath as <database file name>_<msName>-L.csv or -S.csv; an
                ' existing file is deleted and replaced.
                sLogFile = modAppUtils.UserAppPath & "\" & IO.Path.GetFileNameWithoutExtension(Me.msPath) & "_" & Me.msName & "-" & If(bLong, "L", "S") & ".csv"
                If modAppUtils.FileExists(sLogFile) Then File.Delete(sLogFile)
                oSW = New StreamWriter(sLogFile, False)
                Using oSW
                    oSW.WriteLine("Number,Gene,Symbol,Timeframe,Dynamic,Used,Removed,Mean,StDev,MeanPPT,StDevPPT,MeanHR,StDevHR,MeanEC,StDevEC")

                    For nGeneIdx = 0 To nNumGenes - 1
                        fFitness = 0
                        fPPT = 0
                        fHR = 0
                        fEC = 0

                        fFitness_StDev = 0
                        fPPT_StDev = 0
                        fHR_StDev = 0
                        fEC_StDev = 0

                        ' A gene that was never force-enabled has no list and is written with all
                        ' means and deviations at 0.
                        If malistGeneDeleteEffect(nGeneIdx) Is Nothing = False Then
                            For Each fit As CDeleteEffect In malistGeneDeleteEffect(nGeneIdx)
                                fFitness += fit.dFitness
                                fPPT += fit.dPPT
                                fHR += fit.dHR
                                fEC += fit.dEC
                            Next

                            ' Means are sums divided by the used count. For effects 2, 4 and 6 the
                            ' mean is 4, squared deviations sum to 8, and the deviation is
                            ' sqrt(8/3) ≈ 1.633, a population deviation since it divides by n
                            ' rather than n - 1.
                            If manGeneUsedCount(nGeneIdx) > 0 Then
                                fFitness /= manGeneUsedCount(nGeneIdx)
                                fPPT /= manGeneUsedCount(nGeneIdx)
                                fHR /= manGeneUsedCount(nGeneIdx)
                                fEC /= manGeneUsedCount(nGeneIdx)

                                For Each fit As CDeleteEffect In malistGeneDeleteEffect(nGeneIdx)
                                    fFitness_StDev += (fit.dFitness - fFitness) ^ 2
                                    fPPT_StDev += (fit.dPPT - fPPT) ^ 2
                                    fHR_StDev += (fit.dHR - fHR) ^ 2
                                    fEC_StDev += (fit.dEC - fEC) ^ 2
                                Next

                                fFitness_StDev = (fFitness_StDev / manGeneUsedCount(nGeneIdx)) ^ 0.5
                                fPPT_StDev = (fPPT_StDev / manGeneUsedCount(nGeneIdx)) ^ 0.5
                                fHR_StDev = (fHR_StDev / manGeneUsedCount(nGeneIdx)) ^ 0.5
                                fEC_StDev = (fEC_StDev / manGeneUsedCount(nGeneIdx)) ^ 0.5
                            End If
                        End If

                        ' colGenes is a 1-based Collection, and oGenes keys also start at 1, hence
                        ' 1 + nGeneIdx.
                        typInput = CType(colGenes(oGenes(1 + nGeneIdx)), TypeInput)

                        ' Formula and symbol are quoted with embedded quotes doubled. The rounded
                        ' numbers are quoted too, so a decimal comma from the current culture
                        ' stays inside one CSV field.
                        oSW.WriteLine(typInput.nNumber.ToString() & "," & """" & typInput.sFormula.Replace("""", """""") & """,""" & typInput.sSymbol.Replace("""", """""") & """," & _
                                    typInput.nTimeframe & "," & typInput.bDynamic.ToString() & "," & manGeneUsedCount(nGeneIdx) & "," & _
                                    manGeneDeleteCount(nGeneIdx) & ",""" & _
                                    Math.Round(fFitness, 4) & """,""" & _
                                    Math.Round(fFitness_StDev, 4) & """,""" & _
                                    Math.Round(fPPT, 4) & """,""" & _
                                    Math.Round(fPPT_StDev, 4) & """,""" & _
                                    Math.Round(fHR, 4) & """,""" & _
                                    Math.Round(fHR_StDev, 4) & """,""" & _
                                    Math.Round(fEC, 4) & """,""" & _
                                    Math.Round(fEC_StDev, 4) & """")
                    Next
                End Using
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            ' Only exceptions accepted by FilterNativeException are caught; the native detail it
            ' leaves in sError is added to the logged stack trace.
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Records in input tracking that every input except this direction's signal input has been
    ''' used, keyed by database path, run name, input number and direction.
    ''' </summary>
    Public Sub MarkAllInputsAsBeenUsed(ByVal bLong As Boolean, ByVal colGenes As Collection)
        Dim sError As String = String.Empty
        Try
            Dim nColIdx As Integer
            Dim typInput As TypeInput

            ' The loop is 0-based while the Collection is 1-based, hence the + 1 when reading an
            ' item.
            For nColIdx = 0 To colGenes.Count - 1
                typInput = DirectCast(colGenes(nColIdx + 1), TypeInput)
                If typInput.nSignal <> If(bLong, enuAISignalType.enuLong, enuAISignalType.enuShort) Then
                    CInputTracking.SetTracking_InputBeenUsed(msPath, msName, typInput.nNumber, bLong)
                End If
            Next
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err().Number, Err().Description, _
                     ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the grid rows for each gene unless the grid table already has rows (for dDate when
    ''' dynamic), so an existing grid is never overwritten or duplicated. If the grid table is
    ''' missing, the rules, stats and disabled-genes tables are created with it as a set.
    ''' </summary>
    Public Sub SaveGrid(ByVal nGenes As Integer, ByVal bLong As Boolean, ByVal dDate As Date, _
                            ByVal bDeleteExistingRulesTable As Boolean)
        Dim sError As String = String.Empty
        Dim oDataConn As CADOConnection = Nothing
        Try
            Dim nGeneIdx As Integer
            Dim sSQL As String
            Dim sTableName As String
            Dim oData As DataTable
            Dim bResults As Boolean

            oDataConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            sTableName = msName & If(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)

            If CheckGridTable(bLong) = False Then
                CreateGridTable(bLong)
                CreateRulesTable(bLong, nGenes, bDeleteExistingRulesTable)
                CreateStatsTable(bLong)
                CreateDisabledGenesTable(bLong)
            End If

            oDataConn.Open()

            sSQL = "SELECT * FROM [" & sTableName & "]"

            If mbDynamic Then
                sSQL = sSQL & " WHERE [Date] = #" & DateFormatToUS(dDate) & "#"
            End If

            oData = oDataConn.GetDataTable(sSQL, sTableName)
            ' A null result and an empty table both count as no grid.
            bResults = Not oData Is Nothing AndAlso oData.Rows.Count > 0

            If bResults = False Then
                ' One INSERT per gene; the statement text comes from SaveGrid_SQLStatement for
                ' that gene and the same date.
                For nGeneIdx = 0 To nGenes - 1
                    sSQL = SaveGrid_SQLStatement(bLong, nGeneIdx, dDate)

                    oDataConn.ExecuteNonQuery(sSQL)
                Next
            End If

            ' Setting the reference to Nothing after disposing makes the Finally block skip a
            ' second Dispose; on an exception, Finally does the disposal.
            oDataConn.Close()
            oDataConn.Dispose()
            oDataConn = Nothing
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        Finally
            If oDataConn IsNot Nothing Then oDataConn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a positional INSERT with no column list, so the value order must match the grid
    ''' table's column order: 1-based gene number, the gene's long or short type, the date when
    ''' dynamic, then mnDiscretization - 1 grid cells. Returns Nothing if building fails.
    ''' </summary>
    Public Function SaveGrid_SQLStatement(ByVal bLong As Boolean, ByVal nGene As Integer, ByVal dEndDate As Date) As String
        Dim sError As String = String.Empty
        Dim sSQLGrid As String
        Dim sQuery As String
        Dim sTableName As String
        Dim nCellIdx As Integer

        Try
            sTableName = msName & If(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)
            sQuery = NumericToUS(nGene + 1) & ","

            sQuery = sQuery & NumericToUS(If(bLong, CInt(manTypeLong(nGene)), CInt(manTypeShort(nGene))) _
                                          ) & ","

            If mbDynamic Then
                sQuery = sQuery & "#" & DateFormatToUS(dEndDate) & "#, "
            End If

            ' There are mnDiscretization - 1 cells. With mnDiscretization = 5, cells 0..3 are
            ' written as four values, with a comma after the first three only.
            For nCellIdx = 0 To mnDiscretization - 2
                If bLong Then
                    sQuery = sQuery & NumericToUS(mafGridLong(nGene, nCellIdx))
                Else
                    sQuery = sQuery & NumericToUS(mafGridShort(nGene, nCellIdx))
                End If

                If nCellIdx < mnDiscretization - 2 Then
                    sQuery = sQuery & ","
                End If
            Next

            sSQLGrid = "INSERT INTO [" & sTableName & "] VALUES(" & sQuery & ")"
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)

            Return Nothing
        End Try

        Return sSQLGrid
    End Function

    ''' <summary>
    ''' Refreshes per-gene statistics and, when auto-disabling is on, rebuilds the disabled-genes
    ''' rows for the date. It returns early if CheckKBs reports that this direction's knowledge base
    ''' is not needed.
    ''' </summary>
    Public Sub SaveStats(ByVal atGenes() As TypeInput, ByVal bLong As Boolean, ByVal dDate As Date, _
                            ByVal bRecalcStats As Boolean)
        Dim sError As String = String.Empty
        Dim sSQL As String
        Dim nGeneIdx As Integer
        Dim nNumEnabled As Integer
        Dim sTable As String
        Dim sTable_ColValues As String
        Dim fHitsMax As Single
        Dim fStDevMax As Single
        Dim fHitRateMax As Single
        Dim fPPTMax As Single
        Dim fFitnessMax As Single
        Dim fSNRMax As Single
        Dim fAPRMax As Single
        Dim fWildersRiskMax As Single
        Dim fExcursionMax As Single
        Dim fNumActiveGenesMax As Single
        Dim fUniquenessMax As Single
        Dim nNumEnabled_Recalc As Integer
        Dim nNumRules_ByName As Integer
        Dim fUsage As Single
        Dim oData As DataTable
        Dim bEnableRecalc As Boolean
        Dim nNumEnabled_Required As Integer
        Dim nGene As Integer
        Dim bEnabled As Boolean
        Dim oDataConn As CADOConnection = Nothing

        Try
            ' Total rules for this direction and date; it is the divisor for each gene's Usage
            ' value below.
            nNumRules_ByName = CountRules(atGenes, bLong, dDate, String.Empty, 0)
            Dim bNeedLongKB As Boolean
            Dim bNeedShortKB As Boolean
            Dim bNeedFreqKB As Boolean

            CheckKBs(bNeedLongKB, bNeedShortKB, bNeedFreqKB)

            If bLong Then
                If Not bNeedLongKB Then Exit Sub
            Else
                If Not bNeedShortKB Then Exit Sub
            End If

            oDataConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oDataConn.Open()

            sTable = msName & If(bLong, LONG_DISABLEDGENES_TABLE, SHORT_DISABLEDGENES_TABLE)

            ' Old disabled-gene rows for this date (or all of them when not dynamic) are removed
            ' first, so the inserts below do not pile up across calls.
            If oDataConn.TableExists(sTable) Then
                sSQL = "DELETE FROM [" & sTable & "]"

                If mbDynamic Then
                    sSQL = sSQL & " WHERE [Date] = #" & DateFormatToUS(dDate) & "#"
                End If

                oDataConn.ExecuteNonQuery(sSQL)
            Else
                CreateDisabledGenesTable(bLong)
            End If

            sTable = msName & If(bLong, LONG_STATS_TABLE, SHORT_STATS_TABLE)

            ' The connection is closed around CreateStatsTable and reopened afterwards. A new
            ' table always forces recalculation.
            If oDataConn.TableExists(sTable) = False Then
                oDataConn.Close()

                CreateStatsTable(bLong)

                oDataConn.Open()

                bRecalcStats = True
            Else
                sSQL = "SELECT * FROM [" & sTable & "] "

                If mbDynamic Then
                    sSQL = sSQL & " WHERE [Date] = #" & DateFormatToUS(dDate) & "#"
                End If

                ' bRecalcStats is reassigned in both branches, so recalculation depends only on
                ' whether stats rows exist for this date, not on the caller's value.
                oData = oDataConn.GetDataTable(sSQL, sTable)
                bRecalcStats = oData Is Nothing OrElse oData.Rows.Count = 0
            End If

            ' Starts at 1, so atGenes(0) is never processed; the array index is the gene number
            ' stored in the Gene column.
            For nGeneIdx = 1 To atGenes.Length - 1
                RaiseEvent UpdateStatus(String.Format("Calculating Report Statistics for {0}: {1} of {2} ({3}%).", If(bLong, "Longs", "Shorts"), nGeneIdx, atGenes.Length - 1, CInt(100 * nGeneIdx / (atGenes.Length - 1))))

                ' Skips the input that is this direction's signal.
                If If(bLong, atGenes(nGeneIdx).nSignal <> enuAISignalType.enuLong, atGenes(nGeneIdx).nSignal <> enuAISignalType.enuShort) Then
                    If bRecalcStats Then
                        nNumEnabled_Recalc = CalculateStats(atGenes, bLong, dDate, String.Empty, nGeneIdx, False, fHitsMax, fFitnessMax, fStDevMax, fPPTMax, fHitRateMax,
                                                            fAPRMax, fSNRMax, fWildersRiskMax, fExcursionMax, fNumActiveGenesMax, fUniquenessMax)

                        ' Usage is enabled rules over total rules, e.g. 30 of 120 gives 0.25; zero
                        ' total rules gives 0 rather than dividing by zero.
                        If nNumRules_ByName = 0 Then
                            fUsage = 0.0#
                        Else
                            fUsage = nNumEnabled_Recalc / nNumRules_ByName
                        End If

                        ' Checks for an existing row for this gene (and date) to choose between
                        ' UPDATE and INSERT.
                        sSQL = "SELECT * FROM [" & sTable & "] WHERE Gene = " & NumericToUS(nGeneIdx)

                        If mbDynamic Then
                            sSQL = sSQL & " And [Date] = #" & DateFormatToUS(dDate) & "#"
                        End If

                        oData = oDataConn.GetDataTable(sSQL, sTable)
                        bEnableRecalc = Not oData Is Nothing AndAlso oData.Rows.Count > 0

                        If bEnableRecalc Then
                            sSQL = "UPDATE [" & sTable & "] SET [NumRules] = " & NumericToUS(nNumEnabled_Recalc)
                            sSQL = sSQL & ", [Hits] = " & NumericToUS(fHitsMax)
                            sSQL = sSQL & ", [Fitness] = " & NumericToUS(fFitnessMax)
                            sSQL = sSQL & ", [StDeviation] = " & NumericToUS(fStDevMax)
                            sSQL = sSQL & ", [PPT] = " & NumericToUS(fPPTMax)
                            sSQL = sSQL & ", [HitRate] = " & NumericToUS(fHitRateMax)
                            sSQL = sSQL & ", [APR] = " & NumericToUS(fAPRMax)
                            sSQL = sSQL & ", [SNR] = " & NumericToUS(fSNRMax)
                            sSQL = sSQL & ", [WildersRisk] = " & NumericToUS(fWildersRiskMax)
                            sSQL = sSQL & ", [Excursion] = " & NumericToUS(fExcursionMax)
                            sSQL = sSQL & ", [BarsInTrade] = " & NumericToUS(fNumActiveGenesMax)
                            sSQL = sSQL & ", [Uniqueness] = " & NumericToUS(fUniquenessMax)
                            sSQL = sSQL & ", [Usage] = " & NumericToUS(fUsage)
                            sSQL = sSQL & " WHERE [Gene] = " & NumericToUS(nGeneIdx)

                            If mbDynamic Then
                                sSQL = sSQL & " And [Date] = #" & DateFormatToUS(dDate) & "#"
                            End If
                        Else
                            ' Positional INSERT: its value order must match the stats table
                            ' columns, with the date second only when dynamic.
                            sTable_ColValues = NumericToUS(nGeneIdx) & ","

                            If mbDynamic Then
                                sTable_ColValues = sTable_ColValues & "#" & DateFormatToUS(dDate) & "#, "
                            End If

                            sTable_ColValues = sTable_ColValues & NumericToUS(nNumEnabled_Recalc) & ", "
                            sTable_ColValues = sTable_ColValues & NumericToUS(fHitsMax) & ", "
                            sTable_ColValues = sTable_ColValues & NumericToUS(fFitnessMax) & ", "
                            sTable_ColValues = sTable_ColValues & NumericToUS(fStDevMax) & ", "
                            sTable_ColValues = sTable_ColValues & NumericToUS(fPPTMax) & ", "
                            sTable_ColValues = sTable_ColValues & NumericToUS(fHitRateMax) & ", "
                            sTable_ColValues = sTable_ColValues & NumericToUS(fAPRMax) & ", "
                            sTable_ColValues = sTable_ColValues & NumericToUS(fSNRMax) & ", "
                            sTable_ColValues = sTable_ColValues & NumericToUS(fWildersRiskMax) & ", "
                            sTable_ColValues = sTable_ColValues & NumericToUS(fExcursionMax) & ", "
                            sTable_ColValues = sTable_ColValues & NumericToUS(fNumActiveGenesMax) & ", "
                            sTable_ColValues = sTable_ColValues & NumericToUS(fUniquenessMax) & ", "
                            sTable_ColValues = sTable_ColValues & NumericToUS(fUsage)

                            sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sTable_ColValues & ")"
                        End If

                        oDataConn.ExecuteNonQuery(sSQL)
                    End If

                    ' Counted whether or not stats were recalculated; this count sets the
                    ' auto-disable threshold below.
                    If atGenes(nGeneIdx).bRequired = False OrElse _
                        (atGenes(nGeneIdx).bFrequencyDomain AndAlso mbFrequencyDomain) Then
                        nNumEnabled_Required += 1
                    End If
                End If
            Next

            ' Writes one disabled-genes row per stats row for this date, in ranked order.
            If mbAutoDisableGenes Then
                RaiseEvent UpdateStatus(String.Format("Automatic Disabling of Genes for {0}.", If(bLong, "Longs", "Shorts")))

                sSQL = "SELECT * FROM [" & sTable & "]"

                If mbDynamic Then
                    sSQL = sSQL & " WHERE [Date] = #" & DateFormatToUS(dDate) & "#"
                End If

                sSQL = sSQL & " ORDER BY ["

                ' mnAutoDisableMetric chooses the ranking column from 0 (NumRules) to 11
                ' (Uniqueness).
                Select Case mnAutoDisableMetric
                    Case 0
                        sSQL = sSQL & "NumRules"
                    Case 1
                        sSQL = sSQL & "Hits"
                    Case 2
                        sSQL = sSQL & "Fitness"
                    Case 3
                        sSQL = sSQL & "StDeviation"
                    Case 4
                        sSQL = sSQL & "PPT"
                    Case 5
                        sSQL = sSQL & "HitRate"
                    Case 6
                        sSQL = sSQL & "APR"
                    Case 7
                        sSQL = sSQL & "SNR"
                    Case 8
                        sSQL = sSQL & "WildersRisk"
                    Case 9
                        sSQL = sSQL & "Excursion"
                    Case 10
                        sSQL = sSQL & "BarsInTrade"
                    Case 11
                        sSQL = sSQL & "Uniqueness"
                End Select

                sSQL = sSQL & "] "
                ' Ties are ordered by gene number, so the same stats always give the same ranking.
                sSQL = sSQL & If(mbAutoDisableHighest, "DESC", "ASC")
                sSQL = sSQL & ", [Gene] ASC"

                oData = oDataConn.GetDataTable(sSQL, sTable)

                ' sTable is switched back to the disabled-genes table here; the stats rows have
                ' already been read into oData.
                sTable = msName & If(bLong, LONG_DISABLEDGENES_TABLE, SHORT_DISABLEDGENES_TABLE)

                If Not oData Is Nothing AndAlso oData.Rows.Count > 0 Then
                    For nGeneIdx = 0 To oData.Rows.Count - 1
                        ' The Gene value read back is used directly as an index into atGenes.
                        nGene = CInt(oData.Rows(nGeneIdx)("Gene"))
                        bEnabled = (atGenes(nGene).bRequired = False OrElse (atGenes(nGene).bFrequencyDomain AndAlso mbFrequencyDomain))

                        sTable_ColValues = NumericToUS(nGene) & ","

                        If mbDynamic Then
                            sTable_ColValues = sTable_ColValues & "#" & DateFormatToUS(dDate) & "#, "
                        End If

                        ' Eligible genes are written True while fewer than the threshold have been
                        ' written, in ranked order. With mfAutoDisablePercent = 25 and 20 eligible
                        ' genes, the threshold is CInt(5) = 5, so the first five eligible genes
                        ' get True and all later rows get False.
                        sTable_ColValues = sTable_ColValues & If(bEnabled AndAlso nNumEnabled < CInt(mfAutoDisablePercent / 100 * nNumEnabled_Required), "True", "False")

                        sSQL = "INSERT INTO [" & sTable & "] VALUES(" & sTable_ColValues & ")"

                        oDataConn.ExecuteNonQuery(sSQL)

                        ' Only eligible genes count toward the threshold; ineligible genes are
                        ' always written False and do not use up a slot.
                        If bEnabled Then
                            nNumEnabled += 1
                        End If
                    Next
                End If
            End If

            oDataConn.Close()
            oDataConn.Dispose()
            oDataConn = Nothing
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        Finally
            If oDataConn IsNot Nothing Then oDataConn.Dispose()
        End Try
    End Sub
End Class
