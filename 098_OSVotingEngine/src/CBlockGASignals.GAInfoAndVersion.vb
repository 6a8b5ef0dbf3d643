' Gives a strategy block its genetic-algorithm side: a probe that finds a bar with results near a
' chosen record and shows them in a modal dialog, accessors for the GA object, genes, chromosomes
' and probe, status readers for training dates and knowledge-base completeness, and setters that
' push rerun and minimum hit-rate changes to both the GA object and the strategy INI. CheckVersion
' upgrades stored tables through a chain of conversion steps, saving the new version label after
' each one. Everything works on shared class fields: moGeneticAlgorithm, mcolGenes,
' matCannedSettings, msStrategyPath, and msUniqueID, which prefixes every table name used here.
Option Strict Off
Option Explicit On

Imports System.IO
Imports OSUtility.modUtility
Imports OSUtility.modDBUtils
Imports OSUtility.modIni
Imports OSUtility.modAITypes
Imports OSUtility.modMiningUtils
Imports EldeLin.modDataCollection
Imports EldeLin.modMain
Imports System.Runtime.CompilerServices
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Imports dao.Field2Class
Imports EldeLin.CNSError
Imports EldeLin
Imports OSUtility
Imports OSIndicators
Imports OSGraphs
Imports EldeLin.CDataEnums
Imports EldeLin.CGlobals
Imports EldeLin.modDate
Imports OSConsensusMatrixSolver
Imports OSGeneticAlgorithmSolver.CGeneticAlgorithm
Imports OSGeneticAlgorithmSolver.CChromosome
Imports OSNeuralNetworkSolver.CNeuralNet
Imports EldeLin.CDataClasses
Imports EldeLin.CBindingList
Imports EldeLin.CXMLData
Imports EldeLin.modAnalyze
Imports EldeLin.modModules
Imports EldeLin.CDocumentationServices
Imports OSUtility.modGrid
Imports OSUtility.modFormat
Imports OSUtility.modAIUtils
Imports OSIndicators.modTechnical
Imports System.Runtime.Remoting.ObjRef
Imports OSVotingEngine.modSDK
Imports System.ComponentModel
Imports OSGeneticAlgorithmSolver.modMath
Imports OSEditor.modSignalEditorUtils

Partial Public Class CBlockGASignals
    Inherits EldeLin.CStrategyBlockBase
    Implements System.IDisposable, ISerializable



    '=========================================================================
    '= THIS FUNCTION RUNS THE PROBE AND DISPLAYS THE RESULTS
    '= ONLY SHOW RESULTS FOR SIGNALS THAT HAVE AT LEAST ONE TRADE
    '=========================================================================
    Private Sub DoVoteProbe(ByVal oDP As CNSDPBase, _
                            ByVal oSignals As CVotingSignalsBase, _
                            ByVal nRec As Integer, _
                            ByVal nPeriodicity As EldeLin.enuPeriodicity, _
                            ByVal nCompression As Short, _
                            ByVal oSymbol As EldeLin.INSSymbol)
        ' Walks outward from nRec to the first nearby bar where GenerateSignals leaves at least
        ' one result in a fresh probe. It tags each result with its gene's measurement kind,
        ' collects disabled gene numbers, and shows one dialog for that bar. At most one dialog
        ' opens per call.
        Dim oProbe As OSUtility.CAIProbe
        Dim i As Integer, j As Integer, n As Integer
        Dim oCurGene As TypeInput
        ' Starts as Nothing and grows one slot at a time. If no gene qualifies it stays Nothing,
        ' and that Nothing is what DisabledGenes and the dialog receive.
        Dim nGenes() As Integer
        Dim nSignals() As Integer
        ' Stays empty unless the data is a future or option and a symbol object was supplied; then
        ' it holds that symbol's trimmed "comgroup" text.
        Dim sGroup As String = ""

        ' An out-of-range record returns before goMouse.Busy, so no busy state is left without a
        ' matching Done.
        If nRec > oDP.NumRec - 1 Or nRec < 0 Then
            Return
        End If

        oProbe = New OSUtility.CAIProbe

        ' Paired with goMouse.Done at the end. No Try surrounds the loop, so an exception in
        ' between leaves Done uncalled.
        goMouse.Busy()

        ' Visits up to 21 bars, alternating around nRec: i=0 gives nRec, i=1 nRec+1, i=2 nRec-1,
        ' i=3 nRec+2, i=4 nRec-2, and so on up to i=19 nRec+10 and i=20 nRec-10. Offsets therefore
        ' cover -10 to +10, nearest first, with the later bar tried before the earlier one at each
        ' distance.
        For i = 0 To 20
            If i = 0 Then
                oProbe.Rec = nRec
            Else
                If i Mod 2 = 0 Then
                    oProbe.Rec = nRec - CInt(Math.Floor(i / 2))
                Else
                    oProbe.Rec = nRec + CInt(Math.Ceiling(i / 2))
                End If
            End If

            ' Neighbours beyond either end of the data are skipped, so near the first or last
            ' record fewer than 21 bars are tried.
            If oProbe.Rec > oDP.NumRec - 1 Or oProbe.Rec < 0 Then
                Continue For
            End If

            ' Computed from the gene collection and handed unchanged to the dialog.
            nSignals = OSUtility.modMiningUtils.GetSignalTypes(mcolGenes)
            If (oDP.SymbolType = enuSymbolType.enuSymbolTypeFuture Or oDP.SymbolType = enuSymbolType.enuSymbolTypeOption) AndAlso oSymbol IsNot Nothing Then
                sGroup = oSymbol.GetString("comgroup").Trim
            End If
            ' Passes 0 and oProbe.Rec + 1 as the range arguments, with the probe attached to
            ' receive results. The AIResults count checked next decides whether this bar is used.
            GenerateSignals(oDP, 0, oProbe.Rec + 1, Nothing, oSignals, nPeriodicity, nCompression, sGroup, oProbe, Nothing, Nothing)

            ' No results for this bar, so the loop tries the next neighbour.
            If oProbe.AIResults.Count = 0 Then
                Continue For
            End If

            ' mcolGenes is a 1-based VB Collection, hence j + 1 while j runs from 0.
            For j = 0 To mcolGenes.Count - 1
                oCurGene = CType(mcolGenes(j + 1), TypeInput)

                '************************
                'CALL DISPLAY EVENT
                If oProbe.LongSig And (oCurGene.nSignal <> enuAISignalType.enuShort) Or _
                    oProbe.LongSig = False And (oCurGene.nSignal <> enuAISignalType.enuLong) Then
                    ' Reached only for genes that apply to the probe's side: a long probe skips
                    ' short-only genes and a short probe skips long-only genes. n counts only
                    ' these genes, so AIResults(n) is paired with the n-th applicable gene. The
                    ' results must therefore come in that order and be at least that many. The
                    ' three flags are set so at most one is True: Boolean sets BoolOperator,
                    ' Filter sets Symbol, Group sets Group, and any other type sets none.
                    If oCurGene.nType = enuAIMeasurementType.enuBoolean Then
                        oProbe.AIResults(n).BoolOperator = True
                        oProbe.AIResults(n).Symbol = False
                        oProbe.AIResults(n).Group = False
                    ElseIf oCurGene.nType = enuAIMeasurementType.enuFilter Then
                        oProbe.AIResults(n).BoolOperator = False
                        oProbe.AIResults(n).Symbol = True
                        oProbe.AIResults(n).Group = False
                    ElseIf oCurGene.nType = enuAIMeasurementType.enuGroup Then
                        oProbe.AIResults(n).BoolOperator = False
                        oProbe.AIResults(n).Symbol = False
                        oProbe.AIResults(n).Group = True
                    Else
                        oProbe.AIResults(n).BoolOperator = False
                        oProbe.AIResults(n).Symbol = False
                        oProbe.AIResults(n).Group = False
                    End If

                    ' Applies only to a non-dynamic GA with 220 or fewer genes. For these, the
                    ' gene's disabled flag for the probe's side decides whether its number is
                    ' recorded. Example: a static GA with 150 genes, a long probe and a gene whose
                    ' bDisabledLong is True puts that gene's nNumber into nGenes.
                    If Not moGeneticAlgorithm.Dynamic AndAlso mcolGenes.Count <= 220 AndAlso _
                        CBool(IIf(oProbe.LongSig, oCurGene.bDisabledLong, oCurGene.bDisabledShort)) Then
                        ' The first append creates a one-element array. Each later append extends
                        ' the array by one and writes the new last slot.
                        If nGenes Is Nothing Then
                            ReDim Preserve nGenes(0)
                        Else
                            ReDim Preserve nGenes(nGenes.Length)
                        End If
                        nGenes(nGenes.Length - 1) = oCurGene.nNumber
                    End If
                    ' Advances only for applicable genes, keeping AIResults indexing aligned with
                    ' the filter above.
                    n = n + 1
                End If
            Next

            ' This is the exact complement of the first two conditions at the earlier gene check.
            ' In this case no gene number was appended, so nGenes is still Nothing when it is
            ' passed with the probe's dynamic date and side.
            If moGeneticAlgorithm.Dynamic OrElse mcolGenes.Count > 220 Then
                moGeneticAlgorithm.DisabledGenes(oProbe.DynamicDate, oProbe.LongSig, nGenes)
            End If

            Dim frmProbe As New frmBlockGASignalsProbe(mcolGenes, _
                                                       oProbe, _
                                                       moGeneticAlgorithm.FitnessType, _
                                                       msStrategyPath, _
                                                       msUniqueID, _
                                                       moStopNBar, _
                                                       moStopNPP, _
                                                       nSignals, _
                                                       oDP.Symbol, _
                                                       sGroup, _
                                                       nGenes)
            ' Modal, so execution waits until the dialog closes, then disposes it. Exit For ends
            ' the search after the first bar with results.
            frmProbe.ShowDialog()
            frmProbe.Dispose()
            Exit For
        Next

        ' Also reached when no nearby bar produced results; in that case no dialog was shown.
        goMouse.Done()
    End Sub
    '=========================================================================
    '= THIS FUNCTION INITIALIZES A GA PROBE OBJECT TO THE GIVEN RECORD
    '=========================================================================
    Public Sub SetGAProbeSettings(ByVal nRecord As Integer)
        ' Each call replaces moGAProbe with a new probe positioned at nRecord, discarding any
        ' earlier probe and its results.
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            moGAProbe = New OSUtility.CAIProbe
            moGAProbe.Rec = nRecord
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Sub
    '=========================================================================
    '= THIS FUNCTION RETURNS THE GA PROBE OBJECT
    '=========================================================================
    Public ReadOnly Property GAProbe() As OSUtility.CAIProbe
        Get
            ' Returns Nothing until SetGAProbeSettings has run at least once.
            Dim sNativeExceptionInfo As String = String.Empty

            Try
                GAProbe = moGAProbe
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property
    '=========================================================================
    '= THIS FUNCTION RETURNS THE DESIRED SIGNALS SETTING MODIFIED BY THE
    '= ACCURACY CONFIGURE BUTTON.  IF IT RETURNS FALSE, THE SETTING IS CUSTOM
    '=========================================================================
    Public Function GetGASignalsAccuracySetting(ByRef fDesiredSignals As Single) As Boolean
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            ' Only a setting of 0 reaches the lookup, so only matCannedSettings(0) is ever read
            ' here. Example: mnCannedSetting = 2 returns False and leaves fDesiredSignals as the
            ' caller passed it. A logged exception also yields False.
            If mnCannedSetting <> 0 Then
                'CUSTOM SETTING HAS BEEN SELECTED
                GetGASignalsAccuracySetting = False
                Exit Function
            End If

            fDesiredSignals = matCannedSettings(mnCannedSetting).DesiredSignals
            GetGASignalsAccuracySetting = True
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function
    '=========================================================================
    '= THIS FUNCTION GETS GA DATES
    '=========================================================================
    Public Sub GetGAInfo(ByVal sStrategyPath As String, _
                         ByRef dLastTrainedLongs As Date, _
                         ByRef dLastTrainedShorts As Date)
        ' Both dates default to an early sentinel literal and stay there for a side that has never
        ' been trained. The database comes from the sStrategyPath argument, while table names come
        ' from the msUniqueID field.
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            Dim bKBsComplete As Boolean = False
            Dim bTrainedOnceLong As Boolean = False
            Dim bTrainedOnceShort As Boolean = False
            Dim dLastDataDate As Date = #1/1/1970# 'long ago
            Dim oDB As dao.Database

            ' With DAO's OpenDatabase, False and True open the file non-exclusively and read-only;
            ' this code only reads table metadata.
            oDB = goDBEngine.OpenDatabase(sStrategyPath, False, True)
            ' The Finally closes the database even if a table lookup fails, for example on a
            ' missing table, and the outer Catch then logs the error. If OpenDatabase itself
            ' throws, this Try is never entered.
            Try
                dLastTrainedLongs = #1/1/1900#
                dLastTrainedShorts = #1/1/1900#

                With moGeneticAlgorithm
                    ' This overload is called only to read out whether each side has been trained
                    ' at least once; the other arguments are placeholders. The second overload,
                    ' below, supplies bKBsComplete.
                    .CheckKBs(Nothing, New TypeGALookup, CDate(Nothing), "", "", Nothing, bTrainedOnceLong, Nothing, Nothing, bTrainedOnceShort, Nothing, Nothing, Nothing)
                End With
                With moGeneticAlgorithm
                    .CheckKBs(False, False, bKBsComplete)
                End With

                If bKBsComplete Then
                    ' When the KBs are incomplete, dLastDataDate keeps its fixed early literal and
                    ' acts only as a floor for the dates below.
                    dLastDataDate = CDate(oDB.TableDefs(msUniqueID & "_Data").LastUpdated)
                End If

                If bTrainedOnceLong Then
                    dLastTrainedLongs = CDate(oDB.TableDefs(msUniqueID & "_Info-L").LastUpdated)
                    ' Reports the later of the _Info-L and _Data update times. Example: if the
                    ' info table was updated before the data table, the data table's time is
                    ' returned.
                    If dLastTrainedLongs < dLastDataDate Then dLastTrainedLongs = dLastDataDate
                End If
                If bTrainedOnceShort Then
                    dLastTrainedShorts = CDate(oDB.TableDefs(msUniqueID & "_Info-S").LastUpdated)
                    ' Same floor rule for shorts, using the _Info-S table.
                    If dLastTrainedShorts < dLastDataDate Then dLastTrainedShorts = dLastDataDate
                End If
            Finally
                '=========================================================================
                '= CLOSE DATABASE
                '=========================================================================
                oDB.Close()
            End Try
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Sub
    '=========================================================================
    '= THIS FUNCTION RETURNS THE GA OBJECT, PRIMARILY FOR VIEWING RESULTS
    '=========================================================================
    Public Function GetGAObject() As OSGeneticAlgorithmSolver.CGeneticAlgorithm
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            GetGAObject = moGeneticAlgorithm
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function
    '=========================================================================
    '= THIS FUNCTION RETURNS THE GENES FOR THIS CLASS
    '=========================================================================
    Public Function GetGenes() As Collection
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            ' Returns the block's own Collection instance, not a copy, so any change a caller
            ' makes also changes what the probe and other members iterate.
            GetGenes = mcolGenes
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function
    '=========================================================================
    '= THIS FUNCTION RETURNS THE LONG OR SHORT ARRAY OF CHROMOSOMES
    '=========================================================================
    Public Function GetChromosomes(ByVal bLong As Boolean) As OSGeneticAlgorithmSolver.CChromosome()
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            If bLong Then
                ' Only the first GA entry is used. The returned array is the same instance held in
                ' matGA(0), not a copy.
                GetChromosomes = matGA(0).LongRules
            Else
                GetChromosomes = matGA(0).ShortRules
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function
    '=========================================================================
    '= THIS FUNCTION RETURNS THE BOOLEAN AS TO WHETHER THE KB FOR THE INDICATOR
    '= OR TOOLBAR SHOULD APPEAR AVAILABLE
    '=========================================================================
    Public Function KBExists(ByRef bSamplesCollected As Boolean, _
                              ByRef nCurIterationsLong As Integer, _
                              ByRef nCurIterationsShort As Integer) As Boolean
        Dim sNativeExceptionInfo As String = String.Empty

        ' These start False, so if CheckKBs leaves them unset the function reports no KB.
        Dim bKBsCompleteLong As Boolean
        Dim bKBsCompleteShort As Boolean

        Try
            'USE A NEWER CHECKKBS CALL
            moGeneticAlgorithm.CheckKBs(Nothing, _
                                        bKBsCompleteLong, _
                                        bKBsCompleteShort, _
                                        bSamplesCollected, _
                                        Nothing, _
                                        Nothing, _
                                        Nothing, _
                                        nCurIterationsLong, _
                                        nCurIterationsShort)

            ' True when at least one side is complete. Example: long complete and short not gives
            ' True. bSamplesCollected and both iteration counts come back through the ByRef
            ' arguments. A logged exception returns False.
            KBExists = bKBsCompleteLong OrElse bKBsCompleteShort
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function
    '=========================================================================
    '= THIS FUNCTION SETS THE RE-RUN FLAG BASED ON THE VALUE PASSED
    '=========================================================================
    Public Sub SetRerunFlag(ByVal bValue As Boolean)
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            'SET BACKGROUND GENETIC ALGORITHM FLAG
            moGeneticAlgorithm.ReRun = bValue

            'SET STRATEGY FILE FLAG
            Using oIni As New CIni(msStrategyPath, msUniqueID)
                ' Stored under section "Rerun", key "Value" for this block's ID, so the flag
                ' persists alongside the in-memory value set just above. Using disposes the CIni
                ' after the save.
                Call oIni.SaveData("Rerun", "Value", bValue)
            End Using
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Sub
    '=========================================================================
    '= THIS FUNCTION SETS THE MIN HIT RATE SO SIGNALS CAN BE RUN WITH A CUSTOM
    '= HIT RATE WITHOUT MODIFYING THE CANNED USER SETTINGS
    '=========================================================================
    Public Sub SetCustomMinHitRate(ByVal nMinHitRate As Integer)
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            'CHECK FOR AUTOMATICMETRIC CASE
            If Me.matCannedSettings(0).AutomaticAdjustment = True AndAlso _
               Me.matCannedSettings(0).AutomaticMetric = enuGALookupType.enuHR Then
                ' With automatic adjustment on and hit rate as the automatic metric, the method
                ' returns without changing, saving or regenerating anything.
                Exit Sub
            End If

            ' Only canned slot 0 changes. It is saved under "Filters" before GetRules(Nothing)
            ' regenerates the rules, so the stored settings and the rebuilt rules agree.
            Me.matCannedSettings(0).MinHitRate = nMinHitRate

            'SAVE THE FILTERS TO THE STRATEGY FILE
            Using oIni As New CIni(msStrategyPath, msUniqueID)
                SaveFilter(matCannedSettings(0), oIni, "Filters")
            End Using

            'REGENERATE THE GA RULES
            GetRules(Nothing)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Sub
    '=========================================================================
    '= GETS A COLLECTION OF SYMBOLS USED IN KB INPUTS
    '=========================================================================
    Public Function GetSystemsUsedInInputs() As List(Of String)
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            Dim sSystem As String
            Dim colSystems As New List(Of String)
            ' Scans every gene row and keeps the Measurement text of rows whose Type is System or
            ' Symbol. Order follows the table, duplicates are kept, and an empty table gives an
            ' empty list. A logged exception returns Nothing.
            For i As Integer = 0 To mdtGAGenes.Rows.Count - 1
                sSystem = CType(mdtGAGenes.Rows(i)("Measurement"), String)
                If CType(mdtGAGenes.Rows(i)("Type"), Integer) = enuAIMeasurementType.enuSystem OrElse _
                   CType(mdtGAGenes.Rows(i)("Type"), Integer) = enuAIMeasurementType.enuSymbol Then
                    colSystems.Add(sSystem)
                End If
            Next

            GetSystemsUsedInInputs = colSystems
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function
    '=========================================================================
    '= THIS FUNCTION CHECKS THE VERSION OF ALL THE KBs AND CONVERTS THE CONTENTS
    '= WHEN NEEDED
    '=========================================================================
    Private Sub CheckVersion(ByVal oIni As CIni, ByVal oConn As CADOConnection)
        '============================================
        'CHECK SPECIFIC KB AND CONVERT VERSION TO OTHERS BASED ON THIS VERSION
        '============================================

        'FIRST UPDATE THE VERSION NUMBER WHEN NECESSARY
        modSDK.UpdateVersion(oIni)

        ' Each If below compares case-insensitively against one label. On a match it runs that
        ' conversion, moves sVersion to the next label and saves it. Because each test sees the
        ' value the previous step wrote, one call cascades from the stored label through every
        ' later step. Example: a label matching the third step runs the third step and every one
        ' after it. A label that matches none converts nothing.
        Dim sVersion As String

        ' Returns "" when the key is missing, and "" matches no step.
        sVersion = oIni.LoadData("General", "StrategyVersion", "")

        If String.Compare(sVersion, "2004 R1", True) = 0 Then
            ' Each step saves its new label right after converting. An exception part way leaves
            ' the INI at the last completed label, and the next call resumes from there.
            Call ConvertFrom2004R1to2004R2(oConn)
            sVersion = "2004 R2"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        '----------------------------------------------
        'CONVERT KB TO 2004 R5 (MACHINE LEARNING)
        '----------------------------------------------
        If String.Compare(sVersion, "2004 R2", True) = 0 Then
            ' Besides adding columns, this step deletes collected samples and clears the
            ' data-collection flag.
            Call ConvertFrom2004R2to2004R5(oConn)
            sVersion = "2004 R5"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        '----------------------------------------------
        'CONVERT KB TO 2005 R1
        '----------------------------------------------
        If String.Compare(sVersion, "2004 R5", True) = 0 Then
            Call ConvertFrom2004R5to2005R1(oConn)
            sVersion = "2005 R1"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2005 R1", True) = 0 Then
            ' This step and the later one at the next R3 label also receive the INI, not just the
            ' connection.
            Call ConvertFrom2005R1to2005R2(oConn, oIni)
            sVersion = "2005 R2"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2005 R2", True) = 0 Then
            Call ConvertFrom2005R2to2005R2E(oConn)
            sVersion = "2005 R2E"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2005 R2E", True) = 0 Then
            Call ConvertFrom2005R2Eto2005R3(oConn)
            sVersion = "2005 R3"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2005 R3", True) = 0 Then
            Call ConvertFrom2005R3to2006R1(oConn, oIni)
            sVersion = "2006 R1"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2006 R1", True) = 0 Then
            Call ConvertFrom2006R1to2006R2E(oConn)
            sVersion = "2006 R2E"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2006 R2E", True) = 0 Then
            Call ConvertFrom2006R2Eto2006R5C(oConn)
            sVersion = "2006 R5C"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2006 R5C", True) = 0 Then
            Call ConvertFrom2007R3Ato2008R2C(oConn)
            sVersion = "2008 R2C"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2008 R2C", True) = 0 Then
            ' From here on the steps live in modAIUtils. This one takes the full genes table name,
            ' while the later steps take only the ID prefix.
            modAIUtils.ConvertTo2011R3G(oConn, Me.msUniqueID & GENES_TABLE)
            sVersion = "2011 R3G"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2011 R3G", True) = 0 Then
            modAIUtils.ConvertTo2016R3G(oConn, msUniqueID)
            sVersion = "2016 R3G"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2016 R3G", True) = 0 Then
            modAIUtils.ConvertTo2016R3H(oConn, msUniqueID)
            sVersion = "2016 R3H"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2016 R3H", True) = 0 Then
            modAIUtils.ConvertTo2016R3I(oConn, msUniqueID)
            sVersion = "2016 R3I"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2016 R3I", True) = 0 Then
            modAIUtils.ConvertTo2016R3I2(oConn, msUniqueID)
            sVersion = "2016 R3I2"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2016 R3I2", True) = 0 Then
            modAIUtils.ConvertTo2016R3J(oConn, msUniqueID)
            sVersion = "2016 R3J"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2016 R3J", True) = 0 Then
            modAIUtils.ConvertTo2019R2E(oConn, msUniqueID)
            sVersion = "2019 R2E"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2019 R2E", True) = 0 Then
            modAIUtils.ConvertTo2019R2H(oConn, msUniqueID)
            sVersion = "2019 R2H"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2019 R2H", True) = 0 Then
            modAIUtils.ConvertTo2019R2I(oConn, msUniqueID)
            sVersion = "2019 R2I"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2019 R2I", True) = 0 Then
            modAIUtils.ConvertTo2019R2J(oConn, msUniqueID)
            sVersion = "2019 R2J"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2019 R2J", True) = 0 Then
            modAIUtils.ConvertTo2019R2K(oConn, msUniqueID)
            sVersion = "2019 R2K"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

        If String.Compare(sVersion, "2019 R2K", True) = 0 Then
            ' This is the final step, so a strategy stays at this last label and later calls
            ' convert nothing.
            modAIUtils.ConvertTo2019R2P(oConn, msUniqueID)
            sVersion = "2019 R2P"
            Call oIni.SaveData("General", "StrategyVersion", sVersion)
        End If

    End Sub

    '==================================================================================================================
    '= NOTES ON CONVERSION FROM 2004 R1 to 2004 R2
    '=
    '=   TYPE CHANGES -
    '=
    '=       NumBarsAgo          TEXT --> NumBarsAgo1    ON CHROMOSME TABLE
    '=
    '=   TABLE CHANGES - REMOVED FIELDS
    '=
    '=       NumBarsAgo                                  CHROMOSOME TABLE
    '=
    '=   TABLE CHANGES - ADDED FIELDS
    '=
    '=       NumBarsAgo2         TEXT                    CHROMOSOME TABLE
    '=
    '==================================================================================================================
    Private Sub ConvertFrom2004R1to2004R2(ByVal oConn As CADOConnection)
        ' Adds NumBarsAgo1 with 0 in every row. Then it adds NumBarsAgo2, copies the old
        ' NumBarsAgo values into it, and drops NumBarsAgo. If NumBarsAgo1 already exists, the
        ' method logs and exits without checking NumBarsAgo2.
        Dim sTable As String

        sTable = msUniqueID & "_Chromosome"
        If oConn.FieldExists(sTable, "NumBarsAgo1") Then
            EldeLin.modOTError.Log("ConvertFrom2004R1to2004R2: field NumBarsAgo1 already exists in " & sTable)
            Exit Sub
        Else
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [NumBarsAgo1] TEXT(255) NOT NULL")
            oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [NumBarsAgo1] = 0")
        End If
        ' Reached only after NumBarsAgo1 was just added in this call. If NumBarsAgo2 already
        ' exists, the old column is kept.
        If oConn.FieldExists(sTable, "NumBarsAgo2") Then
            EldeLin.modOTError.Log("ConvertFrom2004R1to2004R2: field NumBarsAgo2 already exists in " & sTable)
            Exit Sub
        Else
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [NumBarsAgo2] TEXT(255) NOT NULL")
            oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [NumBarsAgo2] = [NumBarsAgo]")
            ' Must follow the copy into NumBarsAgo2; dropping first would lose the old values.
            oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] DROP [NumBarsAgo]")
        End If
    End Sub

    '==================================================================================================================
    '= NOTES ON CONVERSION FROM 2004 R2 to 2004 R5 (AKA Machine Learning)
    '=
    '=   TABLE CHANGES - ADDED FIELDS
    '=
    '=       AvgBarsInTrade, MaxExcursion, NumActiveGenes    RULES TABLES
    '=
    '==================================================================================================================
    Private Sub ConvertFrom2004R2to2004R5(ByVal oConn As CADOConnection)
        Dim sTable As String

        'ADD NEW FIELDS TO RULES KB'S
        sTable = msUniqueID & "_Rules-L"
        ' Each rules table is altered only if it exists and lacks AvgBarsInTrade. That one field
        ' is taken to mean all three were added. Existing rows then get 0 in each new column.
        If oConn.TableExists(sTable) AndAlso _
            Not oConn.FieldExists(sTable, "AvgBarsInTrade") Then
            Call oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [AvgBarsInTrade] FLOAT NOT NULL, [MaxExcursion] FLOAT NOT NULL, [NumActiveGenes] INT NOT NULL")
            Call oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [AvgBarsInTrade]=0, [MaxExcursion]=0, [NumActiveGenes]=0")
        End If

        sTable = msUniqueID & "_Rules-S"
        If oConn.TableExists(sTable) AndAlso _
            Not oConn.FieldExists(sTable, "AvgBarsInTrade") Then
            Call oConn.ExecuteNonQuery("ALTER TABLE [" & sTable & "] ADD [AvgBarsInTrade] FLOAT NOT NULL, [MaxExcursion] FLOAT NOT NULL, [NumActiveGenes] INT NOT NULL")
            Call oConn.ExecuteNonQuery("UPDATE [" & sTable & "] SET [AvgBarsInTrade]=0, [MaxExcursion]=0, [NumActiveGenes]=0")
        End If

        'MUST UPGRADE TO 2004 R5 BEFORE SAMPLES CAN BE COLLECTED
        moGeneticAlgorithm.DeleteSamples()
        ' Runs after DeleteSamples, so samples are collected again after the upgrade.
        mbDataCollectionComplete = False
    End Sub
    '==================================================================================================================
    '= NOTES ON CONVERSION FROM 2004 R5 to 2005 R1 (AS BASELINE FOR OS)
    '= CONVERTS THE OLD MOVING AVERAGE MEASUREMENTS TO THE NEW MOVING AVERAGE WITH A TYPE PARAMETER
    '= AND RENAMES CERTAIN TECHNICAL INDICATORS SO THE NEW NAMES ARE CORRECTLY CONVERTED.
    '==================================================================================================================
    Private Sub ConvertFrom2004R5to2005R1(ByVal oConn As CADOConnection)
        ' Paired by index with oMAType, so both arrays must keep the same length and order. For
        ' example, the second name gets enuSimple.
        Dim saMAs() As String = {"Moving Average (Exponential)", _
                                 "Moving Average (Simple)", _
                                 "Moving Average (Triangular)", _
                                 "Moving Average (Weighted)"}
        Dim oMAType() As enuMAType = {enuMAType.enuExponential, _
                                      enuMAType.enuSimple, _
                                      enuMAType.enuTriangular, _
                                      enuMAType.enuWeighted}
        ' Paired by index with saNewAggs. Each old aggregate name is replaced by the entry at the
        ' same position.
        Dim saAggs() As String = {"Highest High Price Indicator", _
                                  "Highest Volume Indicator", _
                                  "Lowest Low Price Indicator"}
        Dim saNewAggs() As String = {"Highest High Price", _
                                     "Highest Volume", _
                                     "Lowest Low Price"}

        Dim sMeasureTable As String = msUniqueID & "_Measurements"
        Dim sParameterTable As String = msUniqueID & "_Parameters"
        Dim sSQL As String
        Dim sOldMeasurement As String
        Dim sSMeasurement As String
        Dim oDT As DataTable
        Dim i As Integer, j As Integer
        Dim sDate As String

        'CHANGE ALL OLD MOVING AVERAGES TO NEW ONES
        For i = 0 To saMAs.Length - 1
            ' SQLFixup is applied to every text value placed inside quotes in these statements.
            sSQL = "SELECT * FROM [" & sMeasureTable & "] WHERE Measurement='" & SQLFixup(saMAs(i)) & "'"
            oDT = oConn.GetDataTable(sSQL, sMeasureTable)
            If oDT.Rows.Count > 0 Then
                For j = 0 To oDT.Rows.Count - 1
                    ' Each measurement row's Name keys its parameter rows. The existing Periods
                    ' row gets Parameter 1, and a new Type row is inserted with Parameter 0 and
                    ' the matching enuMAType value passed through NumericToUS.
                    sOldMeasurement = CStr(oDT.Rows(j).Item("Name"))
                    'ADD THE TYPE PARM FOR THIS MA MEASUREMENT
                    sSQL = "UPDATE [" & sParameterTable & "] SET Parameter = 1 WHERE Name='" & SQLFixup(sOldMeasurement) & "' AND ParameterName='Periods'"
                    Call oConn.ExecuteNonQuery(sSQL)
                    sSQL = "INSERT INTO [" & _
                            sParameterTable & "] ([Name], [Parameter], [ParameterName], [Value]) VALUES ('" & _
                            SQLFixup(sOldMeasurement) & "', 0, '" & _
                            SQLFixup("Type") & "', " & _
                            NumericToUS(CInt(oMAType(i))) & ")"
                    Call oConn.ExecuteNonQuery(sSQL)
                Next

                'NOW CHANGE THE MEASURMENT FROM THE OLD WAY TO THE NEW
                sSQL = "UPDATE [" & sMeasureTable & "] SET Measurement = 'Moving Average' WHERE Measurement='" & SQLFixup(saMAs(i)) & "'"
                ' Runs after all parameter rows for this MA kind are updated and renames every row
                ' of that kind in one statement.
                Call oConn.ExecuteNonQuery(sSQL)
            End If
        Next

        'CHANGE ALL AGGREGATE SERIES TO THEIR NEW NAMES
        For i = 0 To saAggs.Length - 1
            sSQL = "SELECT * FROM [" & sMeasureTable & "] WHERE Measurement='" & SQLFixup(saAggs(i)) & "'"
            oDT = oConn.GetDataTable(sSQL, sMeasureTable)
            If oDT.Rows.Count > 0 Then
                'if your here, I found the records requested
                For j = 0 To oDT.Rows.Count - 1

                    'NOW CHANGE THE VALUES AS A SINGLE UPDATE STATEMENT
                    sSMeasurement = SQLFixup(saAggs(i))
                    ' Despite its name, sDate holds the new measurement name. The UPDATE text does
                    ' not use j, so its first execution renames every row with the old name and
                    ' later passes match none.
                    sDate = SQLFixup(saNewAggs(i))    'CHANGES THE NAME/TITLE OF METRIC, NOT ITS PARAMETERS
                    sSQL = "UPDATE [" & sMeasureTable & "] SET [" & sMeasureTable & "].[Measurement] = '" & sDate & "' " & _
                           "WHERE ((([" & sMeasureTable & "].[Measurement])='" & sSMeasurement & "'));"
                    Call oConn.ExecuteNonQuery(sSQL)
                Next
            End If
        Next

    End Sub

End Class
