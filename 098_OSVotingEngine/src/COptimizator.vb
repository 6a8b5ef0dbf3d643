' Chooses parameter values for strategy systems and filters by backtesting. Three searches are
' offered: a sweep of one parameter, an exhaustive grid over several parameters, and a cheaper
' parameter-by-parameter search. Each feeds trial signals through a caller-supplied delegate and
' scores them with OptimizeProfit, which applies stops, computes profit statistics and keeps the
' best result by one chosen metric. A separate global path first gathers per-date parameter arrays
' into nested sorted lists keyed by period, date, name and symbol during a collection pass. The
' training pass then reduces each name's arrays to one vector, either by averaging and snapping to
' the parameter grid or by majority vote. The searches share state only through the ByRef
' best-statistics record, the current and optimal parameter arrays passed between them, and the
' global cancel flag.
Option Strict On

Imports WelmeLor
Imports EldeLin
Imports OSUtility
Imports OSUtility.modProfit
Imports OSUtility.modUtilityMain
Imports OSStops
Imports OSStops.CBlockStops
Imports System.Runtime.InteropServices
Imports OSVotingEngineResource

''' <summary>
''' Apart from the constructor, every method here is Shared and works only through its arguments and
''' the global settings, trace switch, profile and process objects.
''' </summary>
Friend Class COptimizator

    Private moStrategy As CStrategyBlockBase

    ''' <summary>
    ''' The same strategy object as moStrategy, seen through the INSOptimize interface.
    ''' </summary>
    Private moOptimize As INSOptimize

    Public Sub New(ByVal oStrategy As CStrategyBlockBase)
        Me.moStrategy = oStrategy
        ' CType makes construction throw InvalidCastException when the strategy does not implement
        ' INSOptimize.
        Me.moOptimize = CType(oStrategy, INSOptimize)
    End Sub

    ' #################################################################################
    '  Global Optimization Methods
    '  Global Optimization uses the existing optimization functions in order to optimize all stocks
    '  participating in the strategy (selected from scanner) to paramaters.
    ' #################################################################################

    Public Shared Sub GlobalOptimizationCollectData(ByVal tSettings As TypeAnalyzeSettings, ByVal oPeriod As CPeriod, ByVal dDate As Date, ByVal sName As String, ByVal sSymbol As String, ByVal afParam() As Single, ByRef listResults As SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, SortedList))))
        Dim listPeriodResults As SortedList(Of Date, SortedList(Of String, SortedList))
        Dim listDateResults As SortedList(Of String, SortedList)
        Dim listNameResults As SortedList

        If tSettings.nPass <> enuNeuralNetworkPass.enuCollectData Then Exit Sub

        If listResults Is Nothing Then
            listResults = New SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, SortedList)))
        End If

        ' Each level is fetched if present or built fresh. A freshly built level is not yet
        ' attached to its parent; the write-back block below attaches it, so removing that block
        ' would lose every newly created branch.
        If listResults.ContainsKey(oPeriod) Then
            listPeriodResults = listResults(oPeriod)
        Else
            listPeriodResults = New SortedList(Of Date, SortedList(Of String, SortedList))
        End If

        If listPeriodResults.ContainsKey(dDate) Then
            listDateResults = listPeriodResults(dDate)
        Else
            listDateResults = New SortedList(Of String, SortedList)
        End If

        If listDateResults.ContainsKey(sName) Then
            listNameResults = listDateResults(sName)
        Else
            listNameResults = New SortedList
        End If

        ' The leaf list is a non-generic SortedList keyed by symbol, and its values are the
        ' Single() arrays that RunGlobalOptimization later reads back.
        If listNameResults.ContainsKey(sSymbol) Then
            listNameResults(sSymbol) = afParam
        Else
            listNameResults.Add(sSymbol, afParam)
        End If

        ' For a level that already existed this reassigns the same object and changes nothing; for
        ' a new level it adds the level under its key.
        If listDateResults.ContainsKey(sName) Then
            listDateResults(sName) = listNameResults
        Else
            listDateResults.Add(sName, listNameResults)
        End If

        If listPeriodResults.ContainsKey(dDate) Then
            listPeriodResults(dDate) = listDateResults
        Else
            listPeriodResults.Add(dDate, listDateResults)
        End If

        If listResults.ContainsKey(oPeriod) Then
            listResults(oPeriod) = listPeriodResults
        Else
            listResults.Add(oPeriod, listPeriodResults)
        End If
    End Sub

    ''' <summary>
    ''' Drives the global-optimization passes from tSettings.nPass. The initialize pass resets the
    ''' collected tree, and the replace-inputs and finalize passes do nothing. The train pass turns
    ''' each collected set of arrays into one parameter vector per period, date and name in
    ''' listGlobalOptResults. It returns False for those four passes and True for any other pass,
    ''' which it leaves untouched.
    ''' </summary>
    Public Shared Function RunGlobalOptimization(ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal tSettings As TypeAnalyzeSettings, ByVal bFilters As Boolean, _
        ByVal colSystems As Microsoft.VisualBasic.Collection, ByRef listResults As SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, SortedList))), _
        ByRef listGlobalOptResults As SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, Single())))) As Boolean
        ' oPeriod starts from the arguments, but the train loop overwrites it with each key of
        ' listResults, so nPeriodicity and nCompression do not select which periods are reduced.
        Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
        Dim oDateResults As SortedList(Of Date, SortedList(Of String, SortedList))
        Dim oNameResults As SortedList(Of String, SortedList)
        Dim oDateOptResults As SortedList(Of Date, SortedList(Of String, Single()))
        Dim oNameOptResults As SortedList(Of String, Single())
        Dim oFetchedResults As SortedList
        Dim sSymbol As String
        Dim lInd As Integer
        Dim nPeriodInd As Integer
        Dim lNameInd As Integer
        Dim lSymbolInd As Integer
        Dim nParamInd As Integer
        Dim nParamVal As Single
        Dim nValue As Single
        Dim afParams As Single()
        Dim afInput As Single()
        Dim bOptimize As Boolean
        Dim bIncludeInOptimization As Boolean
        Dim sOptimizeName As String
        Dim dDate As Date
        Dim nVoteCount As Integer
        Dim abParamsToOptimize As Boolean()
        Dim bParamsToOptimize As Boolean
        Dim nMaskInd As Integer
        Dim bOptimizeBySelection As Boolean
        Dim anDefParams() As Single
        Dim anMaxParams() As Single
        Dim anMinParams() As Single
        Dim anIncParams() As Single
        Dim arrParamsVotesData() As SortedList(Of Single, Integer)

        ' Global data collecting (the final-results pass is the one pass member the others leave: enuAnalyze is the
        ' ordinary analysis, which runs the systems)
        If tSettings.nPass = enuNeuralNetworkPass.enuReplaceInputs OrElse tSettings.nPass = enuNeuralNetworkPass.enuCollectDataFinalize Then
            Return (False)
        ElseIf tSettings.nPass = enuNeuralNetworkPass.enuCollectDataInitialize Then
            ' Starting a collection run replaces any tree kept from an earlier run, so arrays from
            ' that run are not mixed into the new one.
            listResults = New SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, SortedList)))
            Return (False)
        End If

        ' A stored value of 1 under Time Periods/GlobalOptSelection selects the vote-count
        ' reduction; any other value selects averaging, and 0 is the default passed to LoadData.
        bOptimizeBySelection = (goProfileIni.LoadData("Time Periods", "GlobalOptSelection", 0) = 1)

        ' Global Optimization process
        If tSettings.nPass = enuNeuralNetworkPass.enuTrain Then
            If listResults Is Nothing Then Return (False)

            ' Every train pass builds the output tree anew, mirroring the period and date keys of
            ' listResults; a date whose names all yield nothing still gets an empty entry.
            listGlobalOptResults = New SortedList(Of CPeriod, SortedList(Of Date, SortedList(Of String, Single())))

            For lInd = 0 To listResults.Count - 1
                oPeriod = listResults.Keys(lInd)
                oDateResults = listResults.Values(lInd)
                oDateOptResults = New SortedList(Of Date, SortedList(Of String, Single()))

                ' lNameInd walks the dates of one period. The string keys of the next level are
                ' what gets compared with the .sName of each system or filter further down.
                For lNameInd = 0 To oDateResults.Count - 1
                    dDate = oDateResults.Keys(lNameInd)
                    oNameResults = oDateResults.Values(lNameInd)
                    oNameOptResults = New SortedList(Of String, Single())

                    For lSymbolInd = 0 To oNameResults.Count - 1
                        afParams = Nothing
                        sSymbol = oNameResults.Keys(lSymbolInd)
                        oFetchedResults = oNameResults.Values(lSymbolInd)
                        arrParamsVotesData = Nothing

                        ' Vote mode counts, for each parameter position, how often each value
                        ' appears across this name's arrays, then picks the most frequent value.
                        ' The SortedList keeps values ascending and only a strictly higher count
                        ' replaces the choice, so a tie goes to the smallest value: counts 5→2,
                        ' 7→2, 9→1 pick 5. This branch adds a result without consulting
                        ' colSystems.
                        If bOptimizeBySelection Then
                            ' Optimize by votes count
                            For Each afInput In oFetchedResults.Values
                                If arrParamsVotesData Is Nothing Then
                                    ' The vote table is sized from the first array, so every array
                                    ' of one name must be no longer than the first.
                                    ReDim arrParamsVotesData(afInput.Count - 1)
                                End If

                                For nParamInd = 0 To afInput.Count - 1
                                    If arrParamsVotesData(nParamInd) Is Nothing Then
                                        arrParamsVotesData(nParamInd) = New SortedList(Of Single, Integer)
                                    End If

                                    If arrParamsVotesData(nParamInd).ContainsKey(afInput(nParamInd)) Then
                                        arrParamsVotesData(nParamInd)(afInput(nParamInd)) += 1
                                    Else
                                        arrParamsVotesData(nParamInd).Add(afInput(nParamInd), 1)
                                    End If
                                Next nParamInd
                            Next afInput

                            If arrParamsVotesData IsNot Nothing Then
                                ' afInput is the last array from the For Each, so the winning
                                ' values are written into that collected array in place, and that
                                ' same array object becomes the result.
                                For nParamInd = 0 To afInput.Count - 1
                                    afInput(nParamInd) = arrParamsVotesData(nParamInd).Keys(0)
                                    nVoteCount = arrParamsVotesData(nParamInd).Values(0)

                                    For nMaskInd = 1 To arrParamsVotesData(nParamInd).Values.Count - 1
                                        If arrParamsVotesData(nParamInd).Values(nMaskInd) > nVoteCount Then
                                            nVoteCount = arrParamsVotesData(nParamInd).Values(nMaskInd)
                                            afInput(nParamInd) = arrParamsVotesData(nParamInd).Keys(nMaskInd)
                                        End If
                                    Next nMaskInd
                                Next nParamInd

                                oNameOptResults.Add(sSymbol, afInput)
                            End If
                        Else
                            ' Optimize by average
                            For Each afInput In oFetchedResults.Values
                                If afParams Is Nothing Then ReDim afParams((afInput.Length) - 1)

                                For nParamInd = 0 To afInput.Count - 1
                                    afParams(nParamInd) += afInput(nParamInd)
                                Next nParamInd
                            Next afInput

                            ' Guards the division. With no arrays, afParams stays Nothing and the
                            ' name gets no result.
                            If oFetchedResults.Count > 0 Then
                                For nParamInd = 0 To (afParams.Count) - 1
                                    afParams(nParamInd) /= oFetchedResults.Count
                                Next nParamInd

                                bOptimize = False

                                ' colSystems is a 1-based VB Collection. Its items are cast to
                                ' TypeFilterInfo when bFilters is set and to TypeSystemInfo
                                ' otherwise, so it must hold only the kind that flag names.
                                For nMaskInd = 1 To colSystems.Count
                                    If bFilters Then
                                        With CType(colSystems.Item(nMaskInd), CBlockFilter.TypeFilterInfo)
                                            sOptimizeName = .sName
                                            bIncludeInOptimization = .bEnabled
                                            bParamsToOptimize = .bOptimize
                                            abParamsToOptimize = .abOptimize
                                            anMinParams = .afMinParam
                                            anMaxParams = .afMaxParam
                                            anIncParams = .afIncParam
                                            anDefParams = .afDefParam
                                        End With
                                    Else
                                        With CType(colSystems.Item(nMaskInd), CBlockSystemTesting.TypeSystemInfo)
                                            sOptimizeName = .sName
                                            bIncludeInOptimization = .bEnabled
                                            bParamsToOptimize = .bOptimize
                                            abParamsToOptimize = .abOptimize
                                            anMinParams = .afMinParam
                                            anMaxParams = .afMaxParam
                                            anIncParams = .afIncParam
                                            anDefParams = .afDefParam
                                        End With
                                    End If

                                    ' Only the first entry whose name matches is used. A disabled
                                    ' match leaves the loop with bOptimize still False, so the
                                    ' name is dropped, and a name with no matching entry is
                                    ' dropped too.
                                    If sOptimizeName = sSymbol Then
                                        If Not bIncludeInOptimization Then Exit For
                                        ' When the entry's bOptimize is False, afInput is not
                                        ' rewritten and keeps the values of the last collected
                                        ' array rather than the averages.
                                        If bParamsToOptimize Then
                                            For nParamInd = 0 To (afParams.Count) - 1
                                                ' Snaps the average to the nearest grid value min,
                                                ' min+inc, up to max, stopping early on an exact
                                                ' hit. The test is strict, so a tie keeps the lower
                                                ' value: an average of 12.5 with min 10 and inc 5 is
                                                ' 2.5 from both 10 and 15, so 10 stays, and 12.4
                                                ' also gives 10.
                                                If abParamsToOptimize(nParamInd) Then
                                                    nValue = Math.Abs(afParams(nParamInd) - anMinParams(nParamInd))
                                                    afInput(nParamInd) = anMinParams(nParamInd)
                                                    For nParamVal = anMinParams(nParamInd) + anIncParams(nParamInd) To anMaxParams(nParamInd) Step anIncParams(nParamInd)
                                                        If Math.Abs(afParams(nParamInd) - nParamVal) < nValue Then
                                                            nValue = Math.Abs(afParams(nParamInd) - nParamVal)
                                                            afInput(nParamInd) = nParamVal
                                                            If nValue = 0 Then Exit For
                                                        End If
                                                    Next nParamVal
                                                Else
                                                    ' Parameters not marked for optimization take the
                                                    ' entry's default instead of the average.
                                                    afInput(nParamInd) = anDefParams(nParamInd)
                                                End If
                                            Next nParamInd
                                        End If
                                        bOptimize = True
                                        Exit For
                                    End If
                                Next nMaskInd

                                If bOptimize Then
                                    oNameOptResults.Add(sSymbol, afInput)
                                End If
                            End If
                        End If
                    Next lSymbolInd

                    oDateOptResults.Add(dDate, oNameOptResults)
                Next lNameInd

                listGlobalOptResults.Add(oPeriod, oDateOptResults)
            Next lInd

            ' Records in the profile that a global optimization has run; the train pass then
            ' returns False like the other handled passes.
            goProfileIni.SaveData("Global Optimization", "Performed", True)

            Return (False)
        End If

        Return (True)
    End Function

    ''' <summary>
    ''' Sweeps one parameter from fMin to fMax by fIncrement. Each trial asks Optimizator to produce
    ''' signals for that value, and OptimizeProfit scores them against the best so far. fBestParam
    ''' is set only when a trial beats every earlier one, so it ends at the first value reaching the
    ''' top score and is left unchanged when the result is False. oDP must be a COTDPBase.
    ''' </summary>
    Public Shared Function OptimizeRangeParam(ByVal oStops As CBlockStops, ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, _
                                  ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
                                  ByVal nNumSig As Integer, ByVal bCopySig As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                  ByVal nOptimizeBy As enuCalculationType, _
                                  ByVal fMin As Single, ByVal fMax As Single, ByVal fIncrement As Single, _
                                  ByVal nParamIndex As Integer, ByRef fBestParam As Single, _
                                  ByVal Optimizator As OptimizeDelegateParamSingle, _
                                  ByVal oListArgs As SortedList) As Boolean

        Dim tBestProfit As TypeProfitStats
        Dim anWorkSig() As Integer
        Dim fParamTest As Single
        Dim bResult As Boolean
        Dim oTDP As COTDPBase

        ' These two checks reject an empty signal set and any range the step cannot walk. Equal
        ' bounds or a zero increment make the product 0, and a step pointing away from fMax makes
        ' it negative: fMin 10, fMax 2, fIncrement 1 gives -8.
        If nNumSig <= 0 Then Return False
        If ((fMax - fMin) * fIncrement) <= 0 Then Return False

        ' With bCopySig, each trial works on a private copy refilled from anSig, so every value
        ' starts from the same signals. Without it, the delegate edits anSig itself and each trial
        ' sees what the previous one left.
        If bCopySig Then
            ReDim anWorkSig(nNumSig - 1)
        Else
            anWorkSig = anSig
        End If

        ' Sentinels at the minimum, so the first scored trial becomes the best.
        tBestProfit.nHitRate = Integer.MinValue
        tBestProfit.fAPR = Single.MinValue
        tBestProfit.fTotalNet = Single.MinValue
        tBestProfit.fSignificanceRating = Single.MinValue
        tBestProfit.fAvgPerTrade = Single.MinValue

        If gtsOptimize.TraceVerbose Then
            Trace.WriteLine("Optimizing param-" & nParamIndex & "; " & fMin & " -> " & fMax & " (" & fIncrement & ")")
            Trace.Indent()
        End If

        ' CType throws InvalidCastException here if oDP is not a COTDPBase; its ArrTBO and bars
        ' per year feed the profit calculation.
        oTDP = CType(oDP, COTDPBase)

        ' Tries fMin, fMin+fIncrement and so on up to fMax; fMin 1, fMax 2, fIncrement 0.5 tries
        ' 1, 1.5 and 2.
        For fParamTest = fMin To fMax Step fIncrement
            If bCopySig Then Array.Copy(anSig, anWorkSig, nNumSig)
            If gtsOptimize.TraceVerbose Then
                Trace.Write("Parameter value: " & fParamTest & ";  ")
            End If
            ' A False from the delegate skips scoring for this value without ending the sweep.
            If Optimizator(anWorkSig, nNumSig, oDP, nStartRec, nNumRec, oListArgs, nParamIndex, fParamTest) Then
                If OptimizeProfit(oStops, False, oDP, oDP.ArrClose, oTDP.ArrTBO, oTDP.TradePeriodPC.NumBarsPerYear, anWorkSig, _
                                  anLongScore, anShortScore, nNumSig, _
                                  nStartRec, nNumRec, nOptimizeBy, tBestProfit) Then
                    bResult = True
                    fBestParam = fParamTest
                    If gtsOptimize.TraceVerbose Then
                        Trace.WriteLine("Updating best parameter value to: " & fBestParam)
                    End If
                End If
            ElseIf gtsOptimize.TraceVerbose Then
                Trace.WriteLine("Optimizator.Invoke returned false")
            End If
        Next fParamTest

        If gtsOptimize.TraceVerbose Then
            Trace.Unindent()
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Searches every combination of the parameters flagged in abOptimize on their min, inc and max
    ''' grids, holding the others at afDef. It leaves the best combination in afOpt, or afDef when
    ''' no combination scored. The run count is the product of the grid sizes: two parameters with
    ''' three values each cost nine backtests. afDef must not be longer than nNumParams or afOpt,
    ''' because CopyTo needs room for all of it.
    ''' </summary>
    Public Shared Function OptimizeMultiParamsExhaustive(ByVal oStops As CBlockStops, ByVal bOrders As Boolean, ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, _
                                              ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
                                              ByVal nNumSig As Integer, ByVal bCopySig As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                              ByVal nOptimizeBy As enuCalculationType, _
                                              ByVal abOptimize() As Boolean, _
                                              ByVal afMin() As Single, ByVal afMax() As Single, ByVal afInc() As Single, _
                                              ByVal afDef() As Single, ByVal afOpt() As Single, ByVal nNumParams As Integer, _
                                              ByVal Optimizator As OptimizeDelegateMultiParamSingle, _
                                              ByVal oListArgs As SortedList) As Boolean

        Dim tBestProfit As TypeProfitStats
        Dim anSigWork() As Integer
        Dim afParams() As Single
        Dim lParamIndex As Integer
        Dim lTicks As Long

        If nNumSig <= 0 Then Return (False)

        If bCopySig Then
            ReDim anSigWork(nNumSig - 1)
        Else
            anSigWork = anSig
        End If

        ' This record is passed ByRef through the whole recursion, so every leaf compares against
        ' the best of all earlier leaves.
        tBestProfit.nHitRate = Integer.MinValue
        tBestProfit.fAPR = Single.MinValue
        tBestProfit.fTotalNet = Single.MinValue
        tBestProfit.fSignificanceRating = Single.MinValue
        tBestProfit.fAvgPerTrade = Single.MinValue

        If gtsOptimize.TraceVerbose Then
            Trace.Indent()
            Trace.WriteLine("Optimizing parameters:")
            For lParamIndex = 0 To nNumParams - 1
                If abOptimize(lParamIndex) Then
                    Trace.WriteLine(lParamIndex & ": " & afMin(lParamIndex) & " -> " & afMax(lParamIndex) & " (" & afInc(lParamIndex) & ")")
                End If
            Next lParamIndex

            ' The tick count is taken only when tracing, for TraceTiming after the search.
            lTicks = Now.Ticks
        End If

        ' afParams is the working vector that the recursion overwrites one position at a time. It
        ' starts as the defaults so that positions not being searched already hold their fixed
        ' values.
        ReDim afParams(nNumParams - 1)
        afDef.CopyTo(afParams, 0)

        Dim bResult As Boolean

        ' The recursion starts at the highest index, so that parameter forms the outermost loop
        ' and index 0 varies fastest.
        bResult = OptimizeMultiExhaustive(oStops, bOrders, oDP, oDP.ArrClose, CType(oDP, COTDPBase).ArrTBO, CType(oDP, COTDPBase).TradePeriodPC.NumBarsPerYear, anSig, anLongScore, anShortScore, nNumSig, anSigWork, bCopySig, nStartRec, nNumRec, nOptimizeBy, _
                         abOptimize, afMin, afMax, afInc, afDef, afParams, _
                         afOpt, nNumParams, nNumParams - 1, tBestProfit, Optimizator, oListArgs)

        ' afOpt is written only by leaves that improved the best, so after a False result it still
        ' holds the caller's values, and the defaults replace them.
        If Not bResult Then
            afDef.CopyTo(afOpt, 0)
        End If

        If gtsOptimize.TraceVerbose Then
            TraceTiming(lTicks, "Optimization took ")

            Trace.Unindent()
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Tunes the flagged parameters one at a time instead of jointly, which costs the sum of the
    ''' grid sizes rather than their product: three values each for two parameters means six
    ''' backtests instead of nine. Every position starts at afDef, and afOpt falls back to afDef
    ''' when no parameter found a scoring value.
    ''' </summary>
    Public Shared Function OptimizeMultiParamsIncremental(ByVal oStops As CBlockStops, ByVal bOrders As Boolean, ByVal oDP As CNSDPBase, ByVal oSymbol As INSSymbol, _
                                              ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
                                              ByVal nNumSig As Integer, ByVal bCopySig As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                              ByVal nOptimizeBy As enuCalculationType, _
                                              ByVal abOptimize() As Boolean, _
                                              ByVal afMin() As Single, ByVal afMax() As Single, ByVal afInc() As Single, _
                                              ByVal afDef() As Single, ByVal afOpt() As Single, ByVal nNumParams As Integer, _
                                              ByVal Optimizator As OptimizeDelegateMultiParamSingle, _
                                              ByVal oListArgs As SortedList) As Boolean

        Dim anSigWork() As Integer
        Dim afParams() As Single
        Dim bResult As Boolean
        Dim lParamIndex As Integer
        Dim lTicks As Long

        If nNumSig <= 0 Then Return False

        If bCopySig Then
            ReDim anSigWork(nNumSig - 1)
        Else
            anSigWork = anSig
        End If

        If gtsOptimize.TraceVerbose Then
            Trace.Indent()
            Trace.WriteLine("Optimizing parameters:")
            For lParamIndex = 0 To nNumParams - 1
                If abOptimize(lParamIndex) Then
                    Trace.WriteLine(lParamIndex & ": " & afMin(lParamIndex) & " -> " & afMax(lParamIndex) & " (" & afInc(lParamIndex) & ")")
                End If
            Next lParamIndex

            lTicks = Now.Ticks
        End If

        ' The With block casts oDP once to reach the close, TBO and bars-per-year data; the cast
        ' throws if oDP is not a COTDPBase.
        With CType(oDP, COTDPBase)
            ReDim afParams(nNumParams - 1)
            afDef.CopyTo(afParams, 0)
            bResult = OptimizeMultiIncremental(oStops, bOrders, oDP, .ArrClose, .ArrTBO, .TradePeriodPC.NumBarsPerYear, anSig, anLongScore, anShortScore, nNumSig, anSigWork, bCopySig, nStartRec, nNumRec, nOptimizeBy, _
                            abOptimize, afMin, afMax, afInc, afDef, afParams, _
                            afOpt, nNumParams, Optimizator, oListArgs)
        End With

        If Not bResult Then
            afDef.CopyTo(afOpt, 0)
        End If

        If gtsOptimize.TraceVerbose Then
            TraceTiming(lTicks, "Incremental optimization took ")

            Trace.Unindent()
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' Recursive step of the exhaustive search. nParNum is the position being fixed at this depth
    ''' and counts down; once it passes 0, afCur holds a full combination that is run and scored.
    ''' Returns True when this call or any call beneath it improved tBestProfit, which all calls
    ''' share ByRef, so afOpt ends as the best combination seen.
    ''' </summary>
    Private Shared Function OptimizeMultiExhaustive(ByVal oStops As CBlockStops, ByVal bOrders As Boolean, ByVal oDP As CNSDPBase, _
                                         ByVal afClose() As Single, ByVal anTBO() As Integer, ByVal nNumBarsPerYear As Integer, _
                                         ByVal anSig() As Integer, _
                                         ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
                                         ByVal nNumSig As Integer, _
                                         ByVal anSigWork() As Integer, ByVal bCopySig As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                         ByVal nOptimizeBy As enuCalculationType, _
                                         ByVal abOptimize() As Boolean, _
                                         ByVal afMin() As Single, ByVal afMax() As Single, ByVal afInc() As Single, _
                                         ByVal afDef() As Single, ByVal afCur() As Single, ByVal afOpt() As Single, ByVal nNumParams As Integer, ByVal nParNum As Integer, _
                                         ByRef tBestProfit As TypeProfitStats, _
                                         ByVal Optimizator As OptimizeDelegateMultiParamSingle, _
                                         ByVal oListArgs As SortedList) As Boolean

        Dim bOptim As Boolean
        Dim fParamTest As Single
        Dim lTestInd As Integer

        ' Cancellation is checked on every call, so after a cancel each remaining call returns
        ' False at once while the loops unwind.
        If goProcess.ProcessIsCanceled Then
            Return False
        End If

        ' At a leaf, the work signals are refreshed when copying is on, the delegate runs with the
        ' full vector, and afCur is copied to afOpt only when OptimizeProfit reports a new best.
        If nParNum < 0 Then
            If bCopySig Then
                Array.Copy(anSig, anSigWork, nNumSig)
            End If

            If gtsOptimize.TraceVerbose Then
                Dim s As String = ""
                For lTestInd = 0 To nNumParams - 1
                    s = s & afCur(lTestInd) & ","
                Next lTestInd
                Trace.WriteLine(s)
            End If

            If Not Optimizator(anSigWork, nNumSig, oDP, nStartRec, nNumRec, oListArgs, afCur) Then
                Return False
            End If

            If Not OptimizeProfit(oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSigWork, anLongScore, anShortScore, nNumSig, nStartRec, nNumRec, nOptimizeBy, tBestProfit) Then
                Return False
            End If

            For lTestInd = 0 To nNumParams - 1
                afOpt(lTestInd) = afCur(lTestInd)
            Next lTestInd

            Return True
        Else
            ' A parameter not being searched takes its default and adds no loop, so it does not
            ' multiply the number of runs.
            If Not abOptimize(nParNum) Then
                afCur(nParNum) = afDef(nParNum)
                Return OptimizeMultiExhaustive(oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSig, anLongScore, anShortScore, nNumSig, anSigWork, bCopySig, nStartRec, nNumRec, nOptimizeBy, _
                                               abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams, nParNum - 1, tBestProfit, Optimizator, oListArgs)
            Else
                ' A non-positive increment means a single trial at afMin. It is tested before the
                ' range check, so a negative increment never reaches that check.
                If afInc(nParNum) <= 0 Then
                    afCur(nParNum) = afMin(nParNum)
                    bOptim = OptimizeMultiExhaustive(oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSig, anLongScore, anShortScore, nNumSig, anSigWork, bCopySig, nStartRec, nNumRec, nOptimizeBy, _
                                               abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams, nParNum - 1, tBestProfit, Optimizator, oListArgs)
                Else
                    ' A branch whose range the step cannot walk returns False without running
                    ' anything beneath it, using the same product test as OptimizeRangeParam.
                    If ((afMax(nParNum) - afMin(nParNum)) * afInc(nParNum)) <= 0 Then
                        Return False
                    End If

                    For fParamTest = afMin(nParNum) To afMax(nParNum) Step afInc(nParNum)
                        afCur(nParNum) = fParamTest
                        ' Or keeps True once any value in this loop has improved the best. Unlike
                        ' OrElse it still evaluates the recursive call, so every grid value is
                        ' visited.
                        bOptim = bOptim Or OptimizeMultiExhaustive(oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSig, anLongScore, anShortScore, nNumSig, anSigWork, bCopySig, nStartRec, nNumRec, nOptimizeBy, _
                                                   abOptimize, afMin, afMax, afInc, afDef, afCur, afOpt, nNumParams, nParNum - 1, tBestProfit, Optimizator, oListArgs)
                    Next fParamTest
                End If

                Return bOptim
            End If
        End If
    End Function

    ''' <summary>
    ''' Coordinate search in index order: each flagged parameter is swept over its grid while
    ''' earlier parameters hold their chosen best and later ones hold their current values, which
    ''' start as the defaults. The profit sentinel is reset for each parameter, so each sweep picks
    ''' its own best regardless of scores reached while tuning earlier ones. Returns True if at
    ''' least one parameter found a value that scored.
    ''' </summary>
    Private Shared Function OptimizeMultiIncremental(ByVal oStops As CBlockStops, ByVal bOrders As Boolean, ByVal oDP As CNSDPBase, _
                                              ByVal afClose() As Single, ByVal anTBO() As Integer, ByVal nNumBarsPerYear As Integer, _
                                              ByVal anSig() As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
                                              ByVal nNumSig As Integer, _
                                              ByVal anSigWork() As Integer, ByVal bCopySig As Boolean, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                                    ByVal nOptimizeBy As enuCalculationType, _
                                              ByVal abOptimize() As Boolean, _
                                              ByVal afMin() As Single, ByVal afMax() As Single, ByVal afInc() As Single, _
                                              ByVal afDef() As Single, ByVal afCur() As Single, ByVal afOpt() As Single, ByVal nNumParams As Integer, _
                                              ByVal Optimizator As OptimizeDelegateMultiParamSingle, _
                                              ByVal oListArgs As SortedList) As Boolean

        Dim bOptim As Boolean
        Dim lParamInd As Integer
        Dim fParamTest As Single
        Dim fBestParam As Single
        Dim tProfit As TypeProfitStats

        For lParamInd = 0 To nNumParams - 1
            If abOptimize(lParamInd) Then
                ' DoEvents lets the user interface process input, such as a cancel request,
                ' between parameter sweeps; cancellation is checked only here, not within a sweep.
                Windows.Forms.Application.DoEvents()
                If goProcess.ProcessIsCanceled Then
                    Return False
                End If

                tProfit.nHitRate = Integer.MinValue
                tProfit.fAPR = Single.MinValue
                tProfit.fTotalNet = Single.MinValue
                tProfit.fSignificanceRating = Single.MinValue
                tProfit.fAvgPerTrade = Single.MinValue

                ' Single.MinValue marks that no value of this sweep has scored yet.
                fBestParam = Single.MinValue
                For fParamTest = afMin(lParamInd) To afMax(lParamInd) Step afInc(lParamInd)
                    If bCopySig Then
                        Array.Copy(anSig, anSigWork, nNumSig)
                    End If
                    ' The tested value is written into afCur so the delegate sees it alongside the
                    ' other current positions.
                    afCur(lParamInd) = fParamTest
                    If Optimizator(anSigWork, nNumSig, oDP, nStartRec, nNumRec, oListArgs, afCur) Then
                        If OptimizeProfit(oStops, bOrders, oDP, afClose, anTBO, nNumBarsPerYear, anSigWork, anLongScore, anShortScore, nNumSig, nStartRec, nNumRec, nOptimizeBy, tProfit) Then
                            fBestParam = fParamTest
                        End If
                    End If
                Next fParamTest

                ' After the sweep afCur holds the last grid value tried, so it is reset to the
                ' best, or to the default when nothing scored, before later parameters are tuned.
                ' Entries of afOpt for unflagged parameters are not written here.
                If fBestParam <> Single.MinValue Then
                    bOptim = True
                    afCur(lParamInd) = fBestParam
                    afOpt(lParamInd) = fBestParam
                Else
                    afCur(lParamInd) = afDef(lParamInd)
                    afOpt(lParamInd) = afDef(lParamInd)
                End If
            End If
        Next lParamInd

        Return bOptim
    End Function

    ''' <summary>
    ''' Backtests one trial's signals and reports whether the trial beats tBestProfit on the metric
    ''' chosen by nOptimizeBy. The bar range is inclusive: nStartRec 100 with nNumRec 50 covers bars
    ''' 100 to 149. On an improvement the whole stats record replaces tBestProfit, so its other
    ''' fields follow the winning trial; equal, lower or unknown-metric results return False and
    ''' leave it as it was.
    ''' </summary>
    Private Shared Function OptimizeProfit(ByVal oStops As CBlockStops, ByVal bOrders As Boolean, ByVal oDP As CNSDPBase, ByVal afClose() As Single, ByVal alTBO() As Integer, ByVal nNumBarsPerYear As Integer, _
                                ByVal anSig() As Integer, _
                                ByVal anLongScore() As Short, ByVal anShortScore() As Short, _
                                ByVal nNumSig As Integer, ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                                ByVal nOptimizeBy As enuCalculationType, _
                                ByRef tBestProfit As TypeProfitStats) As Boolean
        Dim tProfit As TypeProfitStats
        Dim tProfitExit As TypeTradeCommissions
        Dim aoOrderStrategy() As COrderStrategy
        Dim nOrders As Integer

        ' In order mode, ApplyStops builds the order strategies for the range and returns how many
        ' it made; zero orders, or a failed profit calculation, count as no result.
        If bOrders Then
            nOrders = oStops.ApplyStops(oDP, alTBO, afClose, nNumBarsPerYear, tProfitExit, Nothing, Nothing, anSig, Nothing, nNumSig, aoOrderStrategy, _
                                nStartRec, nStartRec + nNumRec - 1, _
                                False, False, False, False, False)
            If nOrders = 0 Then
                Return False
            End If

            If Not tProfit.Calculate(alTBO, afClose, nNumBarsPerYear, oDP.ProfitData, aoOrderStrategy, nOrders, nStartRec, nNumRec) Then
                Return False
            End If
        Else
            ' In signal mode, stops are applied to the signals and long and short scores in place,
            ' and the profit is then calculated from the resulting signals.
            If Not oStops.ApplyStops(oDP, anSig, anLongScore, anShortScore, nNumSig, nStartRec, nStartRec + nNumRec - 1, False, False) Then
                Return False
            End If

            tProfit.Calculate(anSig, afClose, alTBO, nNumBarsPerYear, oDP.ProfitData, nStartRec, nNumRec)
        End If

        Select Case nOptimizeBy
            Case enuCalculationType.enuCalculationTypeNetProfit
                If gtsOptimize.TraceVerbose Then
                    Trace.WriteLine("TotalNet: " & tProfit.fTotalNet)
                End If
                ' The comparison is strict, so a trial that only equals the best keeps the earlier
                ' trial; this is why sweeps settle on the first value reaching the top score.
                If tBestProfit.fTotalNet < tProfit.fTotalNet Then
                    tBestProfit = tProfit
                    Return True
                End If
            Case enuCalculationType.enuCalculationTypeAPR
                If gtsOptimize.TraceVerbose Then
                    Trace.WriteLine("APR: " & tProfit.fAPR)
                End If
                If tBestProfit.fAPR < tProfit.fAPR Then
                    tBestProfit = tProfit
                    Return True
                End If
            Case enuCalculationType.enuCalculationTypeHitRate
                If gtsOptimize.TraceVerbose Then
                    Trace.WriteLine("HR: " & tProfit.nHitRate)
                End If
                If tBestProfit.nHitRate < tProfit.nHitRate Then
                    tBestProfit = tProfit
                    Return True
                End If
            Case enuCalculationType.enuCalculationTypeAvgPerTrade
                If gtsOptimize.TraceVerbose Then
                    Trace.WriteLine("AvgPerTrade: " & tProfit.fAvgPerTrade)
                End If
                If tBestProfit.fAvgPerTrade < tProfit.fAvgPerTrade Then
                    tBestProfit = tProfit
                    Return True
                End If
            Case Else
                Return False
        End Select

        Return False
    End Function

#Region " Delegates "
    ''' <summary>
    ''' Single-parameter callback. It receives the work signals, their count, the data, the bar
    ''' range, the extra arguments, the parameter index and the value under test, and returns True
    ''' when signals are ready to score. The array and count are ByRef, so whatever the callback
    ''' leaves in them is what the following OptimizeProfit call scores.
    ''' </summary>
    Public Delegate Function OptimizeDelegateParamSingle(ByRef anSig() As Integer, ByRef nNumSig As Integer, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oListArgs As SortedList, ByVal nParamIndex As Integer, ByVal fTestParam As Single) As Boolean
    ''' <summary>
    ''' Multi-parameter counterpart that receives the whole current parameter vector instead of one
    ''' index and value.
    ''' </summary>
    Public Delegate Function OptimizeDelegateMultiParamSingle(ByRef anSig() As Integer, ByRef nNumSig As Integer, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oListArgs As SortedList, ByVal afParams() As Single) As Boolean
#End Region
End Class
