' Collects genetic-algorithm training samples for one symbol and loads the trained rule sets that
' later drive signal generation. CollectData runs the sample pipeline: it gets voted signals,
' uploads gene and filter inputs, stamps symbol and group IDs, and combines the filters into
' per-bar pass flags. It then calculates trade lengths and constraints, and FormatData compacts
' the surviving records for SaveDataToTable. In dynamic mode, InitializeDynamicBoundaries splits
' history into windows at each CrossedBoundary step, and TrainType uses the same test to choose
' between full and resumed training. GetRules fills the shared matGA array with one CDynamicGA per
' trained end date, each holding long and short rules from GetDynamicRules sorted by fitness.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.Serialization
Imports EldeLin
Imports OSUtility
Imports OSUtility.modAITypes
Imports OSUtility.modNNMath
Imports OSUtility.Collections
Imports OSStops
Imports OSGeneticAlgorithmSolver
Imports OSGeneticAlgorithmSolver.CGeneticAlgorithm
Imports OSIndicators
Imports OSGraphs
Imports MiviVio
Imports System.Windows.Forms

Partial Public Class CBlockGASignals
	Inherits CStrategyBlockBase
	Implements ISerializable, System.IDisposable
	
#Region " Private Members "
#End Region
	
#Region " Private Functions "

    ''' <summary>
    ''' Compacts the per-bar arrays into a dense list of usable samples and returns them through the
    ''' ByRef parameters. Kept records are written to slot lNewHaveTarget, so slot k holds the k-th
    ''' surviving bar. The arrays are trimmed to that count at the end. Returns False when no record
    ''' survives; afData and the filter arrays are then left unchanged, while asInfo and
    ''' anSignalType have already been re-dimensioned.
    ''' </summary>
    Private Function FormatData(ByVal oDP As INSDP, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal anVotedSig() As Integer, ByVal anVotedRec As Integer(), ByVal anBarsInTradeLong() As Integer, ByVal anBarsInTradeShort() As Integer, ByRef afData(,) As Single, ByRef abLongFilter() As Boolean, ByRef abShortFilter() As Boolean, ByRef anLongFilterIndex() As Integer, ByRef anShortFilterIndex() As Integer, ByRef asInfo(,) As String, ByRef afConstraintsLong(,) As Single, ByRef afConstraintsShort(,) As Single, ByRef anSignalType() As Integer) As Boolean

        Dim i, j As Integer
        Dim nNumInputs As Integer = moGeneticAlgorithm.Genes
        ' Gene inputs go into a separate buffer so that reading afData by bar never collides with
        ' writing by sample slot. Its row bound is Genes, so afData must have at least Genes+1
        ' rows.
        Dim afInputData(nNumInputs, nStartRec + nNumRec) As Single
        Dim lNewHaveTarget As Integer = 0
        Dim bSkipThis As Boolean
        ' The filter values are staged in separate arrays for the same reason. The constraint
        ' arrays, by contrast, are compacted in place. That works in the non-voted case because
        ' the write slot never exceeds the bar being read.
        Dim abLongFilterSkip(nStartRec + nNumRec) As Boolean
        Dim abShortFilterSkip(nStartRec + nNumRec) As Boolean
        Dim anLongFilterIndexSkip(nStartRec + nNumRec) As Integer
        Dim anShortFilterIndexSkip(nStartRec + nNumRec) As Integer
        Dim bVoted As Boolean
        Dim bValidTradeLength As Boolean
        Dim lRecStart As Integer
        Dim lRecEnd As Integer
        Dim lNewRec As Integer

        ' Voted mode is chosen only by anVotedSig being non-Nothing. anVotedRec must then also be
        ' supplied and indexed in step with it.
        bVoted = (Not anVotedSig Is Nothing)

        ReDim asInfo(3, nStartRec + nNumRec)
        ReDim anSignalType(nStartRec + nNumRec)
        ' In voted mode, i walks the voted-signal list from 0 and lNewRec is the bar it points at.
        ' Otherwise i is the bar number itself, starting at nStartRec.
        lRecStart = IIf(bVoted, 0, nStartRec)

        If bVoted Then
            lRecEnd = anVotedRec.Length - 1
        Else
            lRecEnd = nStartRec + nNumRec - 1
        End If
        lNewHaveTarget = 0

        For i = lRecStart To lRecEnd

            If bVoted Then
                lNewRec = anVotedRec.GetValue(i)
            Else
                lNewRec = i
            End If

            ' A record is usable only from nStartRec on. In voted mode its trade must also end
            ' inside the window. Example: with nStartRec=100 and nNumRec=50, a code-1 signal at
            ' bar 140 with anBarsInTradeLong(140)=12 ends at 152, is not below 150, and is
            ' dropped; with 9 bars it ends at 149 and is kept. Codes other than 1 or 2 are always
            ' dropped.
            bValidTradeLength = lNewRec >= nStartRec
            If bVoted Then
                Select Case anVotedSig(i)
                    Case 1
                        bValidTradeLength = bValidTradeLength AndAlso lNewRec + anBarsInTradeLong(lNewRec) < nStartRec + nNumRec
                    Case 2
                        bValidTradeLength = bValidTradeLength AndAlso lNewRec + anBarsInTradeShort(lNewRec) < nStartRec + nNumRec
                    Case Else
                        bValidTradeLength = False
                End Select
            End If

            If bValidTradeLength Then
                bSkipThis = False

                ' Collect the input parameter data at this location into array.
                For j = 0 To nNumInputs
                    ' Out-of-range or NaN inputs are written back into afData as 0 before being
                    ' copied. A bad input is therefore kept as zero rather than dropping the
                    ' record.
                    If afData(j, lNewRec) <= Single.MinValue OrElse afData(j, lNewRec) >= Single.MaxValue OrElse Single.IsNaN(afData(j, lNewRec)) Then afData(j, lNewRec) = 0
                    afInputData(j, lNewHaveTarget) = afData(j, lNewRec)
                    bSkipThis = bSkipThis OrElse afData(j, lNewRec) <= Single.MinValue OrElse afData(j, lNewRec) >= Single.MaxValue OrElse Single.IsNaN(afData(j, lNewRec))
                Next j

                ' Collect the constraint data at this location.
                bSkipThis = bSkipThis _
                            Or afConstraintsLong(0, lNewRec) <= Single.MinValue Or afConstraintsLong(0, lNewRec) >= Single.MaxValue _
                            Or afConstraintsLong(1, lNewRec) <= Single.MinValue Or afConstraintsLong(1, lNewRec) >= Single.MaxValue _
                            Or afConstraintsLong(2, lNewRec) <= Single.MinValue Or afConstraintsLong(2, lNewRec) >= Single.MaxValue _
                            Or afConstraintsLong(3, lNewRec) <= Single.MinValue Or afConstraintsLong(3, lNewRec) >= Single.MaxValue _
                            Or afConstraintsLong(4, lNewRec) <= Single.MinValue Or afConstraintsLong(4, lNewRec) >= Single.MaxValue _
                            Or afConstraintsLong(5, lNewRec) <= Single.MinValue Or afConstraintsLong(5, lNewRec) >= Single.MaxValue _
                            Or afConstraintsLong(6, lNewRec) <= Single.MinValue Or afConstraintsLong(6, lNewRec) >= Single.MaxValue
                ' The short constraints are tested like the long ones. Both arrays are read at
                ' rows 0 to 6, so each needs at least seven rows covering every visited bar.
                ' Because Or does not short-circuit, all comparisons run.
                bSkipThis = bSkipThis _
                            Or afConstraintsShort(0, lNewRec) <= Single.MinValue Or afConstraintsShort(0, lNewRec) >= Single.MaxValue _
                            Or afConstraintsShort(1, lNewRec) <= Single.MinValue Or afConstraintsShort(1, lNewRec) >= Single.MaxValue _
                            Or afConstraintsShort(2, lNewRec) <= Single.MinValue Or afConstraintsShort(2, lNewRec) >= Single.MaxValue _
                            Or afConstraintsShort(3, lNewRec) <= Single.MinValue Or afConstraintsShort(3, lNewRec) >= Single.MaxValue _
                            Or afConstraintsShort(4, lNewRec) <= Single.MinValue Or afConstraintsShort(4, lNewRec) >= Single.MaxValue _
                            Or afConstraintsShort(5, lNewRec) <= Single.MinValue Or afConstraintsShort(5, lNewRec) >= Single.MaxValue _
                            Or afConstraintsShort(6, lNewRec) <= Single.MinValue Or afConstraintsShort(6, lNewRec) >= Single.MaxValue

                If Not bSkipThis Then
                    ' The asInfo rows are: symbol, entry date, long exit date and short exit date.
                    ' Both exit dates are looked up for every kept record, so both bar offsets
                    ' must be valid records even when only one side's length was checked.
                    asInfo(0, lNewHaveTarget) = oDP.Symbol
                    asInfo(1, lNewHaveTarget) = oDP.Date(lNewRec).ToString
                    asInfo(2, lNewHaveTarget) = oDP.Date(lNewRec + anBarsInTradeLong(lNewRec)).ToString
                    asInfo(3, lNewHaveTarget) = oDP.Date(lNewRec + anBarsInTradeShort(lNewRec)).ToString

                    If bVoted Then
                        ' The raw voted signal code is stored per sample; non-voted samples get 0.
                        anSignalType(lNewHaveTarget) = anVotedSig.GetValue(i)
                    Else
                        anSignalType(lNewHaveTarget) = 0
                    End If

                    ' Constraints are shifted down to the compacted slot; the columns past the
                    ' final count are discarded by the trim below.
                    afConstraintsLong(0, lNewHaveTarget) = afConstraintsLong(0, lNewRec)
                    afConstraintsLong(1, lNewHaveTarget) = afConstraintsLong(1, lNewRec)
                    afConstraintsLong(2, lNewHaveTarget) = afConstraintsLong(2, lNewRec)
                    afConstraintsLong(3, lNewHaveTarget) = afConstraintsLong(3, lNewRec)
                    afConstraintsLong(4, lNewHaveTarget) = afConstraintsLong(4, lNewRec)
                    afConstraintsLong(5, lNewHaveTarget) = afConstraintsLong(5, lNewRec)
                    afConstraintsLong(6, lNewHaveTarget) = afConstraintsLong(6, lNewRec)
                    afConstraintsShort(0, lNewHaveTarget) = afConstraintsShort(0, lNewRec)
                    afConstraintsShort(1, lNewHaveTarget) = afConstraintsShort(1, lNewRec)
                    afConstraintsShort(2, lNewHaveTarget) = afConstraintsShort(2, lNewRec)
                    afConstraintsShort(3, lNewHaveTarget) = afConstraintsShort(3, lNewRec)
                    afConstraintsShort(4, lNewHaveTarget) = afConstraintsShort(4, lNewRec)
                    afConstraintsShort(5, lNewHaveTarget) = afConstraintsShort(5, lNewRec)
                    afConstraintsShort(6, lNewHaveTarget) = afConstraintsShort(6, lNewRec)

                    abLongFilterSkip(lNewHaveTarget) = abLongFilter(lNewRec)
                    abShortFilterSkip(lNewHaveTarget) = abShortFilter(lNewRec)
                    anLongFilterIndexSkip(lNewHaveTarget) = anLongFilterIndex(lNewRec)
                    anShortFilterIndexSkip(lNewHaveTarget) = anShortFilterIndex(lNewRec)
                    lNewHaveTarget += 1
                End If
            End If
        Next i
        ' Reduce the arrays to the filled in amount.
        If lNewHaveTarget > 0 Then
            ' ReDim Preserve may change only the last dimension of a multi-dimensional array,
            ' which is why every 2-D array here keeps records in the last dimension.
            ReDim Preserve afInputData(nNumInputs, lNewHaveTarget - 1)
            afData = afInputData
            ReDim Preserve abLongFilterSkip(lNewHaveTarget - 1)
            ReDim Preserve abShortFilterSkip(lNewHaveTarget - 1)
            ReDim Preserve anLongFilterIndexSkip(lNewHaveTarget - 1)
            ReDim Preserve anShortFilterIndexSkip(lNewHaveTarget - 1)
            abLongFilter = abLongFilterSkip
            abShortFilter = abShortFilterSkip
            anLongFilterIndex = anLongFilterIndexSkip
            anShortFilterIndex = anShortFilterIndexSkip
            ReDim Preserve afInputData(nNumInputs, lNewHaveTarget - 1)
            afData = afInputData
            ReDim Preserve asInfo(3, lNewHaveTarget - 1)
            ReDim Preserve anSignalType(lNewHaveTarget - 1)
            ReDim Preserve afConstraintsLong(6, lNewHaveTarget - 1)
            ReDim Preserve afConstraintsShort(6, lNewHaveTarget - 1)
            FormatData = True
        Else
            FormatData = False
        End If
    End Function
	
    ''' <summary>
    ''' Rebuilds matGA from stored training results. When the GA is dynamic and GetTrainedDates
    ''' finds dates, there is one entry per trained end date; otherwise there is a single entry. The
    ''' single entry's end date is DateTime.MinValue, which is also the default Date value when the
    ''' dynamic lookup finds nothing.
    ''' </summary>
    Private Sub GetRules(ByVal anDisabled As Integer())

        Dim bLongKB As Boolean
        Dim bShortKB As Boolean
        Dim bDontCare As Boolean
        Dim nNumLongGenes As Integer
        Dim nNumShortGenes As Integer
        Dim lNumDates As Integer
		Dim i As Integer
		Dim adEndDate() As Date
		Dim bTrained As Boolean
		Dim oINI As CIni
		Dim atRules() As CChromosome
        Dim bLookupValue As Boolean
        Dim dLookupEndDate As Date

        lNumDates = 1

        ' Load GA parameters.
        nNumLongGenes = CountInputs(mcolGenes, True)
        nNumShortGenes = CountInputs(mcolGenes, False)
        moGeneticAlgorithm.CheckKBs(bLongKB, bShortKB, bDontCare)
        ' A side is loaded only if its knowledge-base check and its grid-table check both pass.
        bLongKB = bLongKB AndAlso moGeneticAlgorithm.CheckGridTable(True)
        bShortKB = bShortKB AndAlso moGeneticAlgorithm.CheckGridTable(False)
        If moGeneticAlgorithm.Dynamic Then
            bLookupValue = moGeneticAlgorithm.GetTrainedDates(msUniqueID, adEndDate)
            If bLookupValue Then lNumDates = adEndDate.Length
        Else
            dLookupEndDate = DateTime.MinValue
        End If

        ' Loop for each train date.
        oINI = New CIni(msStrategyPath, msUniqueID)
	
        ' Any previous matGA contents, including windows from InitializeDynamicBoundaries, are
        ' replaced here.
        ReDim matGA(lNumDates - 1)
        For i = 0 To lNumDates - 1
            If bLookupValue Then dLookupEndDate = adEndDate(i)
            matGA(i) = New CDynamicGA

            ' Load Long Strings from a table.  
            If bLongKB And moGeneticAlgorithm.RunFor <> enuRunFor.enuShorts Then
                ' The same INI object and disabled-gene list serve every date and both sides.
                ' bTrained and atRules are shared ByRef outputs, so they are read right after each
                ' call.
                matGA(i).LongGA = GetDynamicRules(dLookupEndDate, True, nNumLongGenes, oINI, anDisabled, bTrained, atRules)
                matGA(i).TrainedLong = bTrained
                If bTrained Then matGA(i).LongRules = atRules
            End If

            ' Load Short Strings from a table.  
            If bShortKB And moGeneticAlgorithm.RunFor <> enuRunFor.enuLongs Then
                ' The short side mirrors the long side. It is skipped when RunFor is restricted to
                ' longs.
                matGA(i).ShortGA = GetDynamicRules(dLookupEndDate, False, nNumShortGenes, oINI, anDisabled, bTrained, atRules)
                matGA(i).TrainedShort = bTrained
                If bTrained Then matGA(i).ShortRules = atRules
            End If
            ' The end date is recorded even for untrained entries, and TrainType reads it. For
            ' untrained entries after the first, TrainType ignores it.
            matGA(i).EndDataCollection = dLookupEndDate
        Next i
        oINI.Dispose()

    End Sub

    ''' <summary>
    ''' Builds a fresh CGeneticAlgorithm for one side and one end date, and initialises it from the
    ''' INI. If the active canned setting enables automatic adjustment, it first tunes the filter.
    ''' It then loads the grid statistics and the rules for that date. The GA object is returned,
    ''' while bTrained and atRules come back through ByRef.
    ''' </summary>
    Private Function GetDynamicRules(ByVal dDate As Date, ByVal bLong As Boolean, ByVal nGenes As Integer, ByVal oINI As CIni, ByVal anDisabled() As Integer, ByRef bTrained As Boolean, ByRef atRules() As CChromosome) As CGeneticAlgorithm
		Dim result As CGeneticAlgorithm
        Dim moVoGA As List(Of CChromosome)
        Dim sDisabledGenesStatement As String
        Dim sRemoveSpecificRuleStatement As String
        Dim hLow As Single
        Dim bSpecific As Boolean
        Dim bKBTrained As Boolean
        Dim nNumBuy As Integer
        Dim nNumShort As Integer
        Dim nTransactions As Integer
        Dim nSpecificBuy As Integer
        Dim nSpecificShort As Integer
        Dim nPositiveReturns As Integer

        ' Create a CGeneticAlgorithm Object
        result = New CGeneticAlgorithm(msUniqueID, moGeneticAlgorithm.Genes, msStrategyPath)
		
		' Initialize the CGeneticAlgorithm.
		Call InitGA(oINI, result)
        ' The disabled-gene and rule-removal statements must be built first, because CheckKBs and
        ' AdjustFilter both take them. CheckKBs must then run before AdjustFilter, since its
        ' nTransactions output is passed on.
        If matCannedSettings(mnCannedSetting).AutomaticAdjustment Then
            ' Generate Statement of disabled genes
            Call DisabledGenesStatement(mcolGenes, result, dDate, sDisabledGenesStatement, sRemoveSpecificRuleStatement)
            ' Check KBs for specific results.
            result.CheckKBs(mcolGenes, matCannedSettings(mnCannedSetting), dDate, sDisabledGenesStatement, sRemoveSpecificRuleStatement, nTransactions, bSpecific, nSpecificBuy, nSpecificShort, bKBTrained, nNumBuy, nNumShort, nPositiveReturns)
            result.AdjustFilter(mcolGenes, matCannedSettings(mnCannedSetting), dDate, matCannedSettings(mnCannedSetting).AutomaticMetric, sDisabledGenesStatement, sRemoveSpecificRuleStatement, matCannedSettings(mnCannedSetting).DesiredSignals, nTransactions, hLow)
        End If
		' Load GA statistics for validation grid viewing.
		' Load the rules from a table.
        Call result.LoadGrid(msUniqueID, nGenes, bLong, dDate)
        ' LoadRules must leave atRules assigned even when nothing is trained, because the List
        ' constructor below throws ArgumentNullException on Nothing.
        bTrained = result.LoadRules(mcolGenes, bLong, msUniqueID, nGenes, dDate, False, Nothing, False, CGeneticAlgorithm.enuGALookupType.enuPPT, anDisabled, atRules)
		
		' Sort rules by fitness in descending order.  Note that high fitness rules are always low risk and
		' low fitness rules are always high risk.  In low risk situations, we'll rely on the higher probability
		' rules.  When it becomes a high risk situation, we'll rely on less probable but higher return rules.
        moVoGA = New List(Of CChromosome)(atRules)
        ' The comparison delegate sets the order; List.Sort is not stable, so rules of equal
        ' fitness may change places.
        moVoGA.Sort(AddressOf CChromosome.CompareHighestFitness)
        ' The sorted copy is written back through the ByRef parameter, so callers see the rules in
        ' the order produced by CompareHighestFitness.
        atRules = moVoGA.ToArray
		
		Return result
		
	End Function

    ''' <summary>
    ''' Runs the sample pipeline for one symbol. Each upload stage is nested, so any stage that
    ''' returns False silently skips everything after it and nothing is saved.
    ''' </summary>
    Private Sub CollectData(ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal tSettings As TypeAnalyzeSettings, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal oResult As CVotingResultBase)

        Dim anVotedSig() As Integer
        Dim anVotedRec() As Integer
        Dim anSigStrength() As Short
        Dim anSigState() As Short
        Dim afFilterData(,) As Single
        Dim anBarsInTradeLong() As Integer
        Dim anBarsInTradeShort() As Integer
        Dim afInputData(,) As Single
        Dim afConstraintsLong(,) As Single
        Dim afConstraintsShort(,) As Single
        Dim asInfo(,) As String
        Dim anSignalType() As Integer
        Dim nRecs, nFirstRec As Integer
        Dim abLongFilter() As Boolean
        Dim abShortFilter() As Boolean
        Dim anLongFilterIndex() As Integer
        Dim anShortFilterIndex() As Integer
        Dim aoProbeLong() As CAIProbe = Nothing
        Dim aoProbeShort() As CAIProbe = Nothing
        Dim sGroup As String = ""
        Dim colDataFilters As Collection
		
		Dim oFI As FileInfo

        oFI = New FileInfo(moGeneticAlgorithm.Path)
        ' The limit is 1.5 × 1024³ = 1,610,612,736 bytes. Past it, no samples are collected for
        ' this symbol.
        If oFI.Length > 1.5 * 1024 * 1024 * 1024 Then
            goProcess.ProcessMajor = oDP.Symbol & ": Ignoring samples. Reached database size limit"
			Exit Sub
		End If
		
        ' Get training inputs.
        Call GetTrainingPeriod(moGeneticAlgorithm.LastDate, moGeneticAlgorithm.BarsPriorTo, Not moGeneticAlgorithm.DataPeriod, oDP, nStartRec, nNumRec, tSettings, 0, nFirstRec, nRecs)

        ' In dynamic mode the range from GetTrainingPeriod is replaced by records 0 to nNumRec-1,
        ' so all loaded history is sampled.
        If moGeneticAlgorithm.Dynamic Then
            nFirstRec = 0
            nRecs = nNumRec
        End If

		With oSignals
            ' When VotedSignals leaves anVotedSig as Nothing, FormatData falls back to treating
            ' every bar in the window as a sample.
            Call .VotedSignals(nPeriodicity, oDP.Compression, anVotedSig, anVotedRec, Nothing, anSigStrength, anSigState)
		End With
		
        ' Check to see if the symbol is an index or a future on an index.  If so, use the symbol group.
        If oDP.SymbolType = enuSymbolType.enuSymbolTypeFuture Or oDP.SymbolType = enuSymbolType.enuSymbolTypeFuture Then
            ' The group comes from the symbol's "comgroup" string. Without a symbol object it
            ' stays empty, and GroupID is then looked up for an empty name.
            If Not oSymbol Is Nothing Then sGroup = oSymbol.GetString("comgroup").Trim
        End If

        ' Gene values land in afInputData with rows that follow the collection positions;
        ' UploadSymbolAndGroupIDs relies on that layout.
        If UploadData(mcolGenes, msStrategyPath, oDP, nStartRec, nNumRec, msVBARootName & "Gene", afInputData, Nothing, enuAIType.eGeneticAlgorithm, False, mcolTimeframes) Then

            'Get the Filter Criteria foreach group
            colDataFilters = GetUserGADataFilters(tSettings)
            ' User-defined filters take priority; the block's own mcolDataFilters are used when
            ' none are returned.
            If colDataFilters Is Nothing OrElse colDataFilters.Count = 0 Then colDataFilters = mcolDataFilters

            If UploadData(colDataFilters, msStrategyPath, oDP, nStartRec, nNumRec, msVBARootName & "Filter", afFilterData, Nothing, enuAIType.eGeneticAlgorithm, False, mcolTimeframes) Then

                ' This overwrites the symbol-type and group-type gene rows with numeric IDs before
                ' the data is formatted.
                If UploadSymbolAndGroupIDs(mcolGenes, oDP, nStartRec, nNumRec, sGroup, afInputData) Then

                    Call CombineFilterData(colDataFilters, nStartRec, nNumRec, afFilterData, abLongFilter, abShortFilter, anLongFilterIndex, anShortFilterIndex, aoProbeLong, aoProbeShort)

                    ' CalculateTarget must fill the trade-length and constraint arrays for every
                    ' bar up to nStartRec+nNumRec, because FormatData indexes them by bar.
                    Call CalculateTarget(oDP, oSymbol, nStartRec, nNumRec, nFirstRec, nRecs, anBarsInTradeLong, anBarsInTradeShort, afConstraintsLong, afConstraintsShort, tSettings, oResult, anSigStrength, anSigState)

                    ' Format the training data for GA.
                    If FormatData(oDP, nFirstRec, nRecs, anVotedSig, anVotedRec, anBarsInTradeLong, anBarsInTradeShort, afInputData, abLongFilter, abShortFilter, anLongFilterIndex, anShortFilterIndex, asInfo, afConstraintsLong, afConstraintsShort, anSignalType) Then
                        ' Store training data to DB.
                        goProcess.ProcessMajor = String.Format("{0}: Saving Samples...", oDP.Symbol)
                        ' The arrays saved here are the compacted ones FormatData returned, all
                        ' sharing the same sample count.
                        Call moGeneticAlgorithm.SaveDataToTable(afInputData, abLongFilter, abShortFilter, anLongFilterIndex, anShortFilterIndex, asInfo, afConstraintsLong, afConstraintsShort, anSignalType, sGroup)

                        goProcess.ProcessMajor = ""
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' For each input of symbol or group type, fills its row across the window with one numeric ID.
    ''' Row i matches collection position i, which is 1-based. Other input rows are left untouched.
    ''' Always returns True.
    ''' </summary>
    Private Function UploadSymbolAndGroupIDs(ByVal colInputs As Collection, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal sGroup As String, ByRef afData(,) As Single) As Boolean

        Dim oInput As TypeInput
        Dim i, j As Integer
        Dim lEndRec As Integer = nStartRec + nNumRec - 1
        Dim lID As Integer

        For i = 1 To colInputs.Count

            oInput = colInputs(i)
            If oInput.nType = enuAIMeasurementType.enuSymbol Then
                lID = moGeneticAlgorithm.SymbolID(oDP.Symbol)
                For j = nStartRec To lEndRec
                    afData(i, j) = lID
                Next j
            ElseIf oInput.nType = enuAIMeasurementType.enuGroup Then
                lID = moGeneticAlgorithm.GroupID(sGroup)
                For j = nStartRec To lEndRec
                    afData(i, j) = lID
                Next j
            End If

        Next i

        Return True
    End Function

    ''' <summary>
    ''' Turns the required filters into per-bar long and short pass flags. For each side it also
    ''' records the collection position of the first matching filter, with 0 meaning none matched.
    ''' The arrays are sized to the window end, so bars before nStartRec stay False and 0.
    ''' </summary>
    Private Sub CombineFilterData(ByVal colDataFilters As Collection, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afFilterData(,) As Single, ByRef abLongFilter() As Boolean, ByRef abShortFilter() As Boolean, ByRef anLongFilterIndex() As Integer, ByRef anShortFilterIndex() As Integer, ByRef aoProbeLong() As CAIProbe, ByRef aoProbeShort() As CAIProbe)

        Dim oInput As TypeInput
        Dim i, j As Integer
        Dim bLongFiltered As Boolean
        Dim bShortFiltered As Boolean
        Dim nValue As Single
        Dim bMatch As Boolean
        Dim bHadLongFilter As Boolean
        Dim bHadShortFilter As Boolean

        ReDim abLongFilter(nStartRec + nNumRec - 1)
        ReDim abShortFilter(nStartRec + nNumRec - 1)
        ReDim anLongFilterIndex(nStartRec + nNumRec - 1)
        ReDim anShortFilterIndex(nStartRec + nNumRec - 1)

        ' Find out if we had certain filters.
        For i = 1 To colDataFilters.Count

            oInput = colDataFilters(i)
            If oInput.bRequired Then
                ' A filter counts for the long side unless it is short-only, and for the short
                ' side unless it is long-only; a filter for both sides counts for each.
                If oInput.nSignal <> enuAISignalType.enuShort Then bHadLongFilter = True
                If oInput.nSignal <> enuAISignalType.enuLong Then bHadShortFilter = True
            End If
        Next i

        For j = nStartRec To nStartRec + nNumRec - 1
            If moGeneticAlgorithm.ORFilters Then
                ' In OR mode a side starts False only if it has a required filter, so any single
                ' match passes the bar; a side with no required filters passes every bar. In AND
                ' mode both sides start True and any miss fails the bar. Example: with OR, two
                ' long filters and values 0 and 1, the result is False Or False Or True, which is
                ' True.
                bLongFiltered = Not bHadLongFilter
                bShortFiltered = Not bHadShortFilter
            Else
                bLongFiltered = True
                bShortFiltered = True
            End If

            ' Collect the input parameter data at this location into array.
            For i = 1 To colDataFilters.Count

                oInput = colDataFilters(i)
                If oInput.bRequired Then
                    nValue = afFilterData(i, j)
                    ' Does the filter for a long position match?
                    If oInput.nSignal <> enuAISignalType.enuShort Then
                        ' Determine if the filter value matches a long signal.
                        bMatch = IIf(oInput.nType = enuAIMeasurementType.enuBoolean, nValue = 1, nValue = 1)
                        ' Set the long filter to TRUE.
                        If bMatch AndAlso anLongFilterIndex(j) = 0 Then anLongFilterIndex(j) = i
                        ' Probe arrays get the same first-match index, but only when they are
                        ' supplied; CollectData passes Nothing, so none are touched there.
                        If bMatch AndAlso Not aoProbeLong Is Nothing AndAlso aoProbeLong(j) IsNot Nothing AndAlso aoProbeLong(j).FilterIndex = 0 Then aoProbeLong(j).FilterIndex = i
                        ' OR all the filters to allow any one filter to create a signal.
                        If moGeneticAlgorithm.ORFilters Then
                            bLongFiltered = bLongFiltered OrElse bMatch
                            ' AND all the filters to not allow a signal until all filters are fulfilled.
                        Else
                            bLongFiltered = bLongFiltered AndAlso bMatch
                        End If
                    End If
                    ' Does the filter for a short position match?
                    If oInput.nSignal <> enuAISignalType.enuLong Then
                        ' Determine if the filter value matches a short signal.
                        bMatch = IIf(oInput.nType = enuAIMeasurementType.enuBoolean, nValue = 1, nValue = 2)
                        ' Set the short filter to TRUE.
                        If bMatch AndAlso anShortFilterIndex(j) = 0 Then anShortFilterIndex(j) = i
                        ' For the short side a non-boolean filter matches on the value 2, while a
                        ' boolean filter matches on 1.
                        If bMatch AndAlso Not aoProbeShort Is Nothing AndAlso aoProbeShort(j) IsNot Nothing AndAlso aoProbeShort(j).FilterIndex = 0 Then aoProbeShort(j).FilterIndex = i
                        ' OR all the filters to allow any one filter to create a signal.
                        If moGeneticAlgorithm.ORFilters Then
                            bShortFiltered = bShortFiltered OrElse bMatch
                            ' AND all the filters to not allow a signal until all filters are fulfilled.
                        Else
                            bShortFiltered = bShortFiltered AndAlso bMatch
                        End If
                    End If
                End If
            Next i
            ' Store our filters.
            abLongFilter(j) = bLongFiltered
            abShortFilter(j) = bShortFiltered
        Next j

    End Sub

    ''' <summary>
    ''' Chooses between full training and resuming. Full training is chosen when the GA is missing
    ''' or not dynamic, when inputs are automatic, or when there are no windows. Otherwise it takes
    ''' the latest trained end date. If today has not reached it, training resumes. Otherwise it
    ''' steps day by day up to today and returns full at the first step boundary crossed.
    ''' </summary>
    Private Function TrainType() As enuAITrain

        Dim dLastEndDate As Date
        Dim dLastRequiredDate As Date
        Dim dDate As Date
        Dim dNextDate As Date
        Dim lCounter As Integer
        Dim i As Integer

        If moGeneticAlgorithm Is Nothing OrElse Not moGeneticAlgorithm.Dynamic Then
            TrainType = enuAITrain.enuAITrainFull
        ElseIf moGeneticAlgorithm.AutoInputs Then
            TrainType = enuAITrain.enuAITrainFull
        ElseIf matGA Is Nothing OrElse matGA.Length = 0 Then
            TrainType = enuAITrain.enuAITrainFull
        Else
            ' Get last end date from list.
            If matGA.Length < 2 Then
                ' With only one window, the GA's own LastDate is used instead of that window's end
                ' date.
                dLastEndDate = moGeneticAlgorithm.LastDate
            Else
                ' Window 0 seeds the search whether or not it was trained; later windows count
                ' only if at least one side was trained.
                dLastEndDate = matGA(0).EndDataCollection
            End If
            For i = 1 To matGA.Length - 1
                If matGA(i).EndDataCollection > dLastEndDate AndAlso (matGA(i).TrainedLong Or matGA(i).TrainedShort) Then dLastEndDate = matGA(i).EndDataCollection
            Next i
            dLastRequiredDate = Today

            ' When last end date is less than last end date that we trained for, then
            If dLastRequiredDate < dLastEndDate Then
                TrainType = enuAITrain.enuAITrainResumeTraining
            Else
                dDate = dLastEndDate
                dNextDate = dLastEndDate.AddDays(1)
                ' Example with a monthly step: stepping from day 31 to day 1 makes 31 > 1, so a
                ' boundary is crossed and full training is returned.
                Do While dNextDate.Date <= dLastRequiredDate.Date
                    ' If we find that the next date is the date that crosses a boundary from
                    If CrossedBoundary(dDate, dNextDate) Then
                        Return enuAITrain.enuAITrainFull
                    End If
                    dDate = dNextDate
                    dNextDate = dNextDate.AddDays(1)
                    lCounter += 1
                Loop
                TrainType = enuAITrain.enuAITrainResumeTraining
            End If
        End If

    End Function

    ''' <summary>
    ''' Rebuilds matGA as one window per step boundary between the GA's LastDate and the trading
    ''' date after the last bar. This happens only when data exists, the GA is dynamic, and LastDate
    ''' is before mdTrainDateEnd. Each window ends at its boundary date and starts BarsPriorTo
    ''' records earlier, clamped at record 0.
    ''' </summary>
    Private Sub InitializeDynamicBoundaries(ByVal oDP As CNSDPBase)

        Dim dDate As Date
        Dim dNextDate As Date
        Dim lDateRecord As Integer
        Dim dLastDate As Date
        Dim lNum As Integer

        ' An empty array, not Nothing, is left when no window applies; TrainType treats both as
        ' full training.
        ReDim matGA(-1)
        If oDP.NumRec > 0 AndAlso moGeneticAlgorithm.Dynamic AndAlso moGeneticAlgorithm.LastDate < mdTrainDateEnd Then
            'Determine the date to start training by, to incorporate all of the yearly/monthly trees that have previously been calculated
            dDate = moGeneticAlgorithm.LastDate  'Get the last date that this system was traingd up to already, so we don't retrain any steps incorrectly
            ' The loop runs to the trade date after the final bar, so a boundary that falls just
            ' past the data can still be found.
            dLastDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(oDP.Date(oDP.NumRec - 1))
            Do While dDate < dLastDate
                ' Search for the next date in the date field.
                dNextDate = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NextTradeDate(dDate)
                If CrossedBoundary(dDate, dNextDate) Then
                    lDateRecord = oDP.FindRecordByDate(dNextDate)
                    ' A boundary date with no matching record is skipped, so windows exist only
                    ' for dates present in the data.
                    If lDateRecord >= 0 Then
                        ReDim Preserve matGA(lNum)
                        matGA(lNum) = New CDynamicGA
                        ' Example: with BarsPriorTo=250 and the boundary at record 100,
                        ' max(100-250, 0) is 0, so the window starts at the first bar's date.
                        matGA(lNum).StartDataCollection = oDP.Date(Math.Max(lDateRecord - moGeneticAlgorithm.BarsPriorTo, 0))
                        matGA(lNum).EndDataCollection = dNextDate
                        matGA(lNum).EndAnalysis = mdTrainDateEnd
                        If lNum > 0 Then
                            ' Each new window closes the previous window's analysis period at its
                            ' own boundary; the last window keeps mdTrainDateEnd.
                            matGA(lNum - 1).EndAnalysis = dNextDate
                        ElseIf mdTrainDateStart > matGA(lNum).StartDataCollection Then
                            ' Only the first window can move mdTrainDateStart, and only earlier,
                            ' so training covers its look-back bars.
                            mdTrainDateStart = matGA(lNum).StartDataCollection
                        End If
                        lNum += 1
                    End If
                End If
                dDate = dNextDate
            Loop
        End If

    End Sub

    ''' <summary>
    ''' Reports whether two consecutive dates fall on different sides of the configured step. Weekly
    ''' uses a drop in DayOfWeek, which runs from Sunday=0 to Saturday=6, so Friday=5 to Monday=1
    ''' crosses. Monthly uses a drop in day-of-month. Quarterly and biyearly also require the new
    ''' month to start a quarter or a half-year. An unmatched step returns the Boolean default,
    ''' False.
    ''' </summary>
    Private Function CrossedBoundary(ByVal dDate As Date, ByVal dNextDate As Date) As Boolean

        Select Case moGeneticAlgorithm.DynamicStep
            Case enuDynamicStepType.enuDaily
                CrossedBoundary = dDate.DayOfYear <> dNextDate.DayOfYear
            Case enuDynamicStepType.enuWeekly
                CrossedBoundary = dDate.DayOfWeek > dNextDate.DayOfWeek
            Case enuDynamicStepType.enuMonthly
                CrossedBoundary = dDate.Day > dNextDate.Day
            Case enuDynamicStepType.enuQuarterly
                CrossedBoundary = dDate.Day > dNextDate.Day And (dNextDate.Month = 1 Or dNextDate.Month = 4 Or dNextDate.Month = 7 Or dNextDate.Month = 10)
            Case enuDynamicStepType.enuBiyearly
                CrossedBoundary = dDate.Day > dNextDate.Day And (dNextDate.Month = 1 Or dNextDate.Month = 7)
            Case enuDynamicStepType.enuYearly
                CrossedBoundary = dDate.Year < dNextDate.Year
        End Select

    End Function

    Private Sub LoadUserDataFilters(ByVal oIni As CIni)

    End Sub

    Private Sub SaveUserDataFilters(ByVal tSettings As TypeAnalyzeSettings)

    End Sub

    Private Function GetUserGADataFilters(ByVal tSettings As TypeAnalyzeSettings) As Collection

        ' Because this returns Nothing, CollectData uses mcolDataFilters.
        Return Nothing

    End Function

    ''' <summary>
    ''' Parses the run of digits at the end of msUniqueID. Example: for "GA12", nPosn starts on '2',
    ''' steps back over '1', stops at 'A', and Substring(2) gives 12. An ID that does not end in a
    ''' digit returns 0.
    ''' </summary>
    Private Function GetGABlockId() As Integer

        Dim nPosn As Integer

        If Char.IsDigit(msUniqueID(msUniqueID.Length - 1)) = False Then
            Return 0
        End If

        nPosn = msUniqueID.Length - 1
        While Char.IsDigit(msUniqueID(nPosn - 1))
            nPosn -= 1
        End While

        Return Integer.Parse(msUniqueID.Substring(nPosn))

    End Function

    Private Sub DoAssistant(ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase)

        Dim ofrmGA As frmBlockGASignalsAssistant

        ' The assistant form is shown modally for this strategy path and ID, then disposed once it
        ' closes.
        ofrmGA = New frmBlockGASignalsAssistant(msStrategyPath, msUniqueID)
        ofrmGA.ShowDialog()
        ofrmGA.Dispose()

    End Sub

#End Region

End Class
