' Menu and button handlers of the AI editor control that add inputs (genes) of each kind and
' delete them. The import path shows a dialog, turns its genes into TypeInputCopy records, and
' passes them to AddInputs. AddInputs rebuilds each one as a TypeInput, rejects duplicates,
' dispatches it by type to the Add* methods, then refreshes the grid through InitData and reports
' counts. The Measurement, Boolean and System menus build one TypeInput from their own dialogs and
' may group several formulas or systems under one shared frequency-domain index. All handlers read
' the shared editor state matInputs, mnAIType, mbDataFilters and mbPostTraining. In KB-editor
' post-training genetic-algorithm mode, additions are handed to the AddGeneToKBs event instead.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Linq
Imports System.Runtime.InteropServices

Imports EldeLin
Imports OSUtility.modAITypes


Partial Public Class ctlAIEditor
    Inherits EldeLin.ctlBase

#Region "Events"

    ''' <summary>
    ''' Raised by AddInputs with the whole batch it added, but only when individual add events are
    ''' off and the editor is a post-training genetic algorithm that is not dynamic.
    ''' </summary>
    Public Event AddInput As AddInputEventHandler
    ''' <summary>
    ''' Raised with (True, False) in genetic-algorithm post-training mode: by AddInputs after
    ''' AddInput, and by the delete button before rows are removed.
    ''' </summary>
    Public Event DeleteKBs As DeleteKBsEventHandler
    ''' <summary>
    ''' Raised by the delete button in place of local deletion when the editor is post-training but
    ''' not a genetic algorithm.
    ''' </summary>
    Public Event RemoveListOfInputs As RemoveListOfInputsEventHandler
    ''' <summary>
    ''' The tCannedGAs variable is passed to handlers of this event before the import dialog is
    ''' built from it.
    ''' </summary>
    Public Event GetCannedSettings As GetCannedSettingsEventHandler

    ''' <summary>
    ''' Raised with the input kind by the Measurement, Boolean and System menus in KB-editor
    ''' post-training genetic-algorithm mode, instead of opening their own dialogs.
    ''' </summary>
    Public Event AddGeneToKBs As AddGeneToKBsEventHandler

#End Region


#Region "Menu handlers"

    ''' <summary>
    ''' Imports genes for a genetic algorithm only; other AI types return at once. The dialog's
    ''' genes are copied field by field into TypeInputCopy records and added as one batch.
    ''' </summary>
    Private Sub mnuImport_Click(sender As Object, e As EventArgs) Handles mnuImport.Click

        Dim sError As String = String.Empty
        Dim tCannedGAs As OSGeneticAlgorithmSolver.CGeneticAlgorithm.TypeGALookup

        Try

            ' AI INPUTS EDITOR
            '-------------------------------------------------------------------------------------
            If mnAIType <> enuAIType.eGeneticAlgorithm Then Exit Sub
            ' 220 is the gene ceiling on this path; it is checked again after the dialog so the
            ' import is trimmed to fit.
            If matInputs.Length > 220 Then
                MsgBox(TL("The maximum number of genes for importing was reached!"),
                   MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Exclamation, TL("AI"))
                Exit Sub
            End If

            ' Initialize
            '-------------------------------------------------------------------------------------
            RaiseEvent GetCannedSettings(tCannedGAs)

            ' The dialog is built from the canned settings filled by the GetCannedSettings event
            ' just above.
            Dim oFrmGA As New frmBlockGAImportRules(Nothing, msProject, True, tCannedGAs, mbShowLong)
            If oFrmGA.ShowDialog = DialogResult.OK Then

                Dim atInputs() As modAIUtils.TypeInputCopy
                Dim sortedInputs As SortedList(Of String, OSGeneticAlgorithmSolver.CChromosome()) = Nothing
                Dim sortedConditions As SortedList(Of String, Collection) = Nothing
                Dim listGenes As List(Of TypeInput) = Nothing
                ' ComputeGenes fills listGenes, which is what the loop below converts.
                oFrmGA.ComputeGenes(mbShowLong, listGenes, sortedInputs, sortedConditions)

                ' An empty listGenes gives ReDim atInputs(-1), an empty array, so the Length check
                ' further down skips AddInputs.
                ReDim atInputs(listGenes.Count - 1)
                For index As Integer = 0 To listGenes.Count - 1
                    Dim tInp As TypeInput = listGenes(index)

                    atInputs(index).sFormula = tInp.sFormula
                    ' A Nothing condition becomes "", because AddInputs calls Replace on
                    ' sCondition in its duplicate check and that would throw on Nothing.
                    If tInp.sCondition Is Nothing Then
                        atInputs(index).sCondition = ""
                    Else
                        atInputs(index).sCondition = tInp.sCondition
                    End If

                    If tInp.oSystem IsNot Nothing Then
                        ' The stored ProgID is looked up by the system's ShortName, so AddInputs
                        ' can later recreate the system object from it.
                        atInputs(index).sProgID = gcolAllSystems(tInp.oSystem.ShortName)

                        ' ReDim takes an upper bound, so the array has NumParameters + 1 slots.
                        ' Only the first NumParameters are filled, and that is the count AddInputs
                        ' reads back.
                        ReDim atInputs(index).afParameters(tInp.oSystem.NumParameters)
                        For Parm As Integer = 0 To tInp.oSystem.NumParameters - 1
                            atInputs(index).afParameters(Parm) = tInp.oSystem.ParameterValue(Parm)
                        Next Parm
                    End If
                    atInputs(index).nIndexSystemMeas = tInp.nIndexSystemMeas
                    atInputs(index).sSymbol = tInp.sSymbol
                    atInputs(index).nTimeframe = tInp.nTimeframe
                    atInputs(index).bDynamic = tInp.bDynamic
                    atInputs(index).nTolerance = tInp.nTolerance

                    atInputs(index).nSignal = tInp.nSignal

                    atInputs(index).nType = tInp.nType
                    atInputs(index).bRequired = tInp.bRequired
                    atInputs(index).bFrequencyDomain = tInp.bFrequencyDomain
                    atInputs(index).sFrequencyDomain = tInp.sFrequencyDomain
                    atInputs(index).nFrequencyDomain = tInp.nFrequencyDomain

                Next index


                ' Trims the batch to what fits under 220. Example: 200 existing inputs and 30
                ' imported gives ReDim Preserve atInputs(19), so 20 are kept and the total is 220.
                If atInputs.Length > 0 Then
                    ' Prevent overflow
                    If (matInputs.Length + atInputs.Length) > 220 Then
                        ReDim Preserve atInputs(220 - matInputs.Length - 1)
                    End If
                    ' Compiling is skipped and individual add events are off, so AddInputs raises
                    ' a single AddInput/DeleteKBs pair for the batch.
                    AddInputs(atInputs, True, False)

                End If

            End If

        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            ' The When filter decides whether the exception is caught at all;
            ' FilterNativeException also fills sError, which is appended to the logged stack
            ' trace.
            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, True)

        End Try

    End Sub

    ''' <summary>
    ''' Adds an array of copied inputs. Each one is rebuilt as a TypeInput, checked against existing
    ''' and earlier batch inputs for duplicates, and then added by type. The batch events and one
    ''' summary message follow.
    ''' </summary>
    Public Sub AddInputs(ByVal atInputs() As modAIUtils.TypeInputCopy, ByVal bSkipCompile As Boolean,
                         Optional ByVal bRaiseIndividualAddEvent As Boolean = False)

        Dim sError As String = String.Empty

        Try

            ' Initialize
            '-------------------------------------------------------------------------------------
            Dim aiInputsToAdd As New List(Of TypeInput)
            Dim nNumAdded As Integer, nNumDuplicates As Integer, nNumFailed As Integer
            Dim tInput As New TypeInput

            Dim ptInputs As New SortedList(Of Integer, TypeInput)
            ' GetValues replaces the empty list. Each accepted input is added to ptInputs, so
            ' later entries in the same batch are also checked against earlier ones.
            ptInputs = GetValues()

            ' New inputs are numbered on from the current count. nFrequencyDomain holds the group
            ' number given to frequency-domain siblings.
            Dim nNumber As Integer = matInputs.Length, nCurrentFD As Integer
            Dim nFrequencyDomain As Integer = nNumber
            ' Frequency-domain data and Symbol/Group/Filter inputs are honoured only for a genetic
            ' algorithm without data filters.
            Dim bAllowFD As Boolean = (mnAIType = enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters)

            ' Go through each input
            '-------------------------------------------------------------------------------------
            For Each tInput1 As modAIUtils.TypeInputCopy In atInputs

                ' A new group starts only when the incoming group value is greater than that of
                ' the last added input. Example: with 5 existing inputs and incoming values 3, 3,
                ' 7, the inputs are numbered 5, 6, 7 and get group numbers 5, 5, 7.
                If tInput1.nFrequencyDomain > nCurrentFD Then nFrequencyDomain = nNumber
                ' Resets every field to its default so that nothing, such as oSystem, carries over
                ' from the previous input.
                tInput = Nothing
                tInput.nNumber = nNumber
                tInput.sFormula = tInput1.sFormula
                tInput.sCondition = tInput1.sCondition

                ' System
                If tInput1.sProgID IsNot Nothing AndAlso tInput1.sProgID.Length > 0 Then
                    ' The system object is recreated from its ProgID. Its parameters are copied by
                    ' index, so afParameters must hold at least NumParameters values.
                    Dim oSystem As EldeLin.CSystemBase = CVotingEngineLib.CreateSystemObject(tInput1.sProgID)
                    For i As Integer = 0 To oSystem.NumParameters - 1
                        oSystem.ParameterValue(i) = tInput1.afParameters(i)
                    Next i
                    tInput.oSystem = oSystem
                End If
                tInput.nIndexSystemMeas = tInput1.nIndexSystemMeas
                tInput.sSymbol = tInput1.sSymbol
                tInput.nTimeframe = tInput1.nTimeframe
                tInput.bDynamic = tInput1.bDynamic
                tInput.nTolerance = tInput1.nTolerance
                tInput.nSignal = tInput1.nSignal

                tInput.nType = tInput1.nType
                tInput.bRequired = tInput1.bRequired

                ' When frequency domain is not allowed, the flag and text are cleared; the group
                ' number is still assigned below.
                If bAllowFD Then
                    tInput.bFrequencyDomain = tInput1.bFrequencyDomain
                    tInput.sFrequencyDomain = tInput1.sFrequencyDomain
                    If tInput.sFrequencyDomain Is Nothing Then tInput.sFrequencyDomain = ""
                Else
                    tInput.bFrequencyDomain = False
                    tInput.sFrequencyDomain = ""
                End If
                tInput.nFrequencyDomain = nFrequencyDomain

                Dim bOKToAdd As Boolean = False, bDuplicate As Boolean = False
                ' An input is a duplicate when several fields match. Formula, condition and
                ' frequency-domain text are compared ignoring spaces and case, and symbol ignoring
                ' case. Timeframe, dynamic, tolerance, required, frequency-domain flag, type and
                ' measurement index must be equal. "SMA( 10 )" and "sma(10)" count as the same
                ' formula.
                For Each tInput2 As TypeInput In ptInputs.Values
                    If tInput2.sCondition Is Nothing Then tInput2.sCondition = ""
                    If StrComp(tInput.sFormula.Replace(" ", ""), tInput2.sFormula.Replace(" ", ""), CompareMethod.Text) = 0 AndAlso
                        StrComp(tInput.sCondition.Replace(" ", ""), tInput2.sCondition.Replace(" ", ""), CompareMethod.Text) = 0 AndAlso
                        StrComp(tInput.sSymbol, tInput2.sSymbol, CompareMethod.Text) = 0 AndAlso _
                        tInput.nTimeframe = tInput2.nTimeframe AndAlso tInput.bDynamic = tInput2.bDynamic AndAlso tInput.nTolerance = tInput2.nTolerance Then
                        ' A signal of 0 on either side matches any signal.
                        If tInput.nSignal = tInput2.nSignal OrElse tInput.nSignal = 0 OrElse tInput2.nSignal = 0 Then
                            If tInput.bRequired = tInput2.bRequired AndAlso tInput.bFrequencyDomain = tInput2.bFrequencyDomain AndAlso
                                StrComp(tInput.sFrequencyDomain.Replace(" ", ""), tInput2.sFrequencyDomain.Replace(" ", ""), CompareMethod.Text) = 0 AndAlso
                                tInput.nType = tInput2.nType AndAlso tInput.nIndexSystemMeas = tInput2.nIndexSystemMeas Then
                                ' Systems match when both are absent, or when both are present
                                ' with equal Name; parameter values are not compared.
                                If (tInput.oSystem Is Nothing AndAlso tInput2.oSystem Is Nothing) OrElse (tInput.oSystem IsNot Nothing AndAlso tInput2.oSystem IsNot Nothing AndAlso _
                                    tInput.oSystem.Name = tInput2.oSystem.Name) Then
                                    ' Exact duplicate
                                    bDuplicate = True
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next tInput2

                If Not bDuplicate Then
                    bOKToAdd = True

                    ' bOKToAdd is the value returned by the type-specific Add method; for system
                    ' inputs it is not reassigned and stays True.
                    Select Case tInput.nType

                        Case enuAIMeasurementType.enuBoolean
                            bOKToAdd = AddBoolean(tInput, False, 0, False, False, bSkipCompile, True, bRaiseIndividualAddEvent)

                        Case enuAIMeasurementType.enuMeasurement
                            bOKToAdd = AddMeasurement(tInput, False, 0, False, bSkipCompile, True, bRaiseIndividualAddEvent)

                        Case enuAIMeasurementType.enuSystem, enuAIMeasurementType.enuSystem
                            AddSystem(tInput, False, 0, bRaiseIndividualAddEvent)

                        Case enuAIMeasurementType.enuSymbol
                            ' Symbol, Group and Filter inputs are passed to
                            ' AddSymbolOrGroupOrFilter only when bAllowFD is set.
                            If bAllowFD Then
                                ' With multiple System Inputs or Genes, Symbol is confusing... 
                                bOKToAdd = AddSymbolOrGroupOrFilter(tInput, enuAIMeasurementType.enuSymbol, bRaiseIndividualAddEvent)
                            End If

                        Case enuAIMeasurementType.enuGroup
                            If bAllowFD Then
                                bOKToAdd = AddSymbolOrGroupOrFilter(tInput, enuAIMeasurementType.enuGroup, bRaiseIndividualAddEvent)
                            End If

                        Case enuAIMeasurementType.enuFilter
                            If bAllowFD Then
                                bOKToAdd = AddSymbolOrGroupOrFilter(tInput, enuAIMeasurementType.enuFilter, bRaiseIndividualAddEvent)
                            End If

                    End Select

                    ' Only an accepted input advances the numbering and the group tracker, so
                    ' rejected inputs leave no gap in nNumber.
                    If bOKToAdd Then
                        nCurrentFD = tInput1.nFrequencyDomain
                        nNumber += 1
                        nNumAdded += 1
                        ptInputs.Add(tInput.nNumber, tInput)
                        aiInputsToAdd.Add(tInput)
                    Else
                        '' Invalid
                        nNumFailed += 1
                    End If

                Else
                    nNumDuplicates += 1
                End If

            Next tInput1

            ' Batch notification runs when per-input events were not raised, and only for a
            ' post-training genetic algorithm that is not dynamic.
            If Not bRaiseIndividualAddEvent AndAlso mnAIType = enuAIType.eGeneticAlgorithm AndAlso mbPostTraining AndAlso Not mbDynamic Then
                RaiseEvent AddInput(aiInputsToAdd.ToArray)
                RaiseEvent DeleteKBs(True, False)
            End If
            ' Reloads the grid from the current inputs before the summary is shown.
            InitData(mbShowLong)

            ' The first line is always shown, even "0 new inputs were added."; the duplicate and
            ' failure lines appear only when their counts are above zero.
            MsgBox(If(nNumAdded = 1, TL("1 New input was added."), nNumAdded & TL(" new inputs were added. ")) & vbCrLf &
                   If(nNumDuplicates > 0, If(nNumDuplicates = 1, TL("1 duplicate input was ignored. "), nNumDuplicates & TL(" duplicate inputs were ignored. ")), "") &
                   If(nNumFailed > 0, If(nNumFailed = 1, TL("1 input did not compile and was ignored. "), nNumFailed & TL(" inputs did not compile and were ignored. ")), ""),
                   MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Exclamation, TL("AI"))

        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)

        End Try

    End Sub

#End Region


#Region "Measurements"

    ''' <summary>
    ''' Adds one or more measurement inputs from the formula builder. Several formulas can be turned
    ''' into a frequency-domain group that shares one group number.
    ''' </summary>
    Private Sub mnuMeasurement_Click(sender As Object, e As EventArgs) Handles mnuMeasurement.Click

        Dim sError As String = String.Empty

        Try

            Dim frmFormulaEditor As New OSVBA.frmFormulaBuilder
            If mbKBEditor AndAlso mnAIType = enuAIType.eGeneticAlgorithm AndAlso mbPostTraining Then
                ' Add to one or multiple KBs
                RaiseEvent AddGeneToKBs(enuAIMeasurementType.enuMeasurement)

            Else
                ' Initialize
                '-------------------------------------------------------------------------------------
                Dim tInput As New TypeInput, aFormulas() As String, sErrorMsg As String
                Dim bFD As Boolean, i As Integer
                ' The dialog title and program type are set before it is shown; saving to the
                ' library is hidden.
                frmFormulaEditor.Initialize(TL("Add Measurement Input "), gnProgramType)
                frmFormulaEditor.ShowSaveToLibraryButton = False

                If frmFormulaEditor.ShowDialog() = DialogResult.OK Then

                    ' Get data
                    '-------------------------------------------------------------------------------------
                    tInput.sCondition = ""

                    tInput.sSymbol = frmFormulaEditor.Symbol

                    ' New measurement inputs start dynamic and not required, with default bin
                    ' settings.
                    tInput.bDynamic = True

                    ' Defaults
                    tInput.bRequired = False
                    tInput.tBinSettings.Initialize()

                    ' ParseMultiInput splits the builder text into aFormulas. On failure,
                    ' sErrorMsg is shown if it is not empty.
                    If ParseMultiInput(frmFormulaEditor.FormulaText, aFormulas, sErrorMsg) Then
                        ' The user is asked about frequency domain only for a genetic algorithm
                        ' without data filters and with more than one formula.
                        If mnAIType = enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters AndAlso aFormulas.Length > 1 Then
                            bFD = MsgBox(String.Format(FREQUENCY_DOMAIN_MESSAGE, "Measurement"), MsgBoxStyle.YesNo Or MsgBoxStyle.ApplicationModal, TL("AI")) = MsgBoxResult.Yes
                        End If
                        tInput.bFrequencyDomain = bFD
                        ' A grouped input keeps the full builder text, and the group number is
                        ' fixed once at the current input count.
                        tInput.sFrequencyDomain = If(tInput.bFrequencyDomain, frmFormulaEditor.FormulaText, "")
                        If tInput.bFrequencyDomain Then tInput.nFrequencyDomain = matInputs.Length

                        Dim bIsMoreThanOne As Boolean
                        For i = 0 To aFormulas.Length - 1
                            tInput.sFormula = aFormulas(i)
                            If Not tInput.bFrequencyDomain Then
                                ' Without grouping, the number is read again on each pass.
                                ' Example: with 4 inputs and a group, all three formulas get 4;
                                ' without a group, each reads matInputs.Length at its own turn.
                                tInput.nFrequencyDomain = matInputs.Length
                            End If
                            bIsMoreThanOne = (i > 0)
                            ' bIsMoreThanOne goes in the slot AddInputs uses for bSkipCompile, so
                            ' only the first formula is passed False there. The loop stops at the
                            ' first formula that fails to add.
                            If Not AddMeasurement(tInput, False, 0, False, bIsMoreThanOne, False, True) Then Exit For
                        Next i

                        ' Only a grouped add refreshes the grid here and raises AddNewInput(True).
                        If tInput.bFrequencyDomain Then
                            InitData(mbShowLong)
                            RaiseEvent AddNewInput(True)
                        End If

                    Else
                        If sErrorMsg.Length > 0 Then
                            MsgBox(TL(sErrorMsg), MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Exclamation, TL("AI"))
                        End If
                    End If

                End If
                frmFormulaEditor.Dispose()

            End If

        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, True)

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the measurement handler, except that the input is added through AddBoolean and
    ''' its required flag follows mbDataFilters.
    ''' </summary>
    Private Sub mnuBoolean_Click(sender As Object, e As EventArgs) Handles mnuBoolean.Click

        Dim sError As String = String.Empty

        Try

            Dim frmFormulaEditor As New OSVBA.frmFormulaBuilder
            If mbKBEditor AndAlso mnAIType = enuAIType.eGeneticAlgorithm AndAlso mbPostTraining Then
                ' Add to one or multiple KBs
                RaiseEvent AddGeneToKBs(enuAIMeasurementType.enuBoolean)

            Else
                ' Initialize
                '-------------------------------------------------------------------------------------
                Dim tInput As New TypeInput, aFormulas() As String, sErrorMsg As String
                Dim nSize As Integer = mdtAIEditor.Rows.Count
                Dim bFD As Boolean, i As Integer
                frmFormulaEditor.Initialize(TL("Add Boolean Input "), gnProgramType)
                frmFormulaEditor.ShowSaveToLibraryButton = False


                If frmFormulaEditor.ShowDialog() = DialogResult.OK Then

                    tInput.sCondition = ""

                    ' Symbol (optional)
                    tInput.sSymbol = frmFormulaEditor.Symbol

                    ' Dynamic
                    tInput.bDynamic = True

                    ' Defaults
                    tInput.bRequired = mbDataFilters
                    ' Bin settings are set to defaults before any formula is parsed, so every
                    ' formula in the loop shares them.
                    tInput.tBinSettings.Initialize()

                    If ParseMultiInput(frmFormulaEditor.FormulaText, aFormulas, sErrorMsg) Then
                        If mnAIType = enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters AndAlso aFormulas.Length > 1 Then
                            bFD = MsgBox(String.Format(FREQUENCY_DOMAIN_MESSAGE, "Boolean"), MsgBoxStyle.YesNo Or MsgBoxStyle.ApplicationModal, TL("AI")) = MsgBoxResult.Yes
                        End If
                        tInput.bFrequencyDomain = bFD
                        tInput.sFrequencyDomain = If(tInput.bFrequencyDomain, frmFormulaEditor.FormulaText, "")
                        If tInput.bFrequencyDomain Then tInput.nFrequencyDomain = matInputs.Length
                        Dim bIsMoreThanOne As Boolean

                        For i = 0 To aFormulas.Length - 1
                            tInput.sFormula = aFormulas(i)
                            If Not tInput.bFrequencyDomain Then
                                tInput.nFrequencyDomain = matInputs.Length
                            End If
                            bIsMoreThanOne = (i > 0)
                            ' bIsMoreThanOne again takes the bSkipCompile slot used by AddInputs,
                            ' and the loop ends at the first failure.
                            If Not AddBoolean(tInput, False, 0, False, False, bIsMoreThanOne, False, True) Then Exit For
                        Next i

                        If tInput.bFrequencyDomain Then
                            InitData(mbShowLong)
                            RaiseEvent AddNewInput(True)
                        End If

                    Else
                        If sErrorMsg.Length > 0 Then
                            MsgBox(TL(sErrorMsg), MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Exclamation, TL("AI"))
                        End If
                    End If

                End If
                frmFormulaEditor.Dispose()

            End If

        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, True)

        End Try

    End Sub

#End Region


#Region "Systems"

    ''' <summary>
    ''' Adds one input per system chosen in the selection dialog. The inputs share the dialog's
    ''' formula, tolerance and symbol, and can optionally form one frequency-domain group.
    ''' </summary>
    Private Sub mnuSystem_Click(sender As Object, e As EventArgs) Handles mnuSystem.Click

        Dim sError As String = String.Empty

        Try

            Dim frmSelect As New frmAISystemSelection()

            If mbKBEditor AndAlso mnAIType = enuAIType.eGeneticAlgorithm AndAlso mbPostTraining Then
                ' Add to one or multiple KBs
                RaiseEvent AddGeneToKBs(enuAIMeasurementType.enuSystem)

            Else

                ' INIT
                '-------------------------------------------------------------------------------------
                Dim tInput As New TypeInput, aoSystems() As EldeLin.CSystemBase
                Dim i As Integer, bFD As Boolean
                frmSelect.Initialize(True)

                If frmSelect.ShowDialog = DialogResult.OK Then
                    ' GetValues fills the formula, the chosen systems, the tolerance and the
                    ' symbol of the shared input.
                    frmSelect.GetValues(tInput.sFormula, aoSystems, tInput.nTolerance, tInput.sSymbol)
                    tInput.sCondition = ""
                    tInput.bDynamic = True
                    tInput.bRequired = mbDataFilters

                    ' Defaults
                    tInput.tBinSettings.Initialize()

                    ' The group prompt appears only for a genetic algorithm without data filters
                    ' and with more than one system selected.
                    If mnAIType = enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters AndAlso aoSystems.Length > 1 Then
                        bFD = MsgBox(String.Format(FREQUENCY_DOMAIN_MESSAGE, "System"), MsgBoxStyle.YesNo Or MsgBoxStyle.ApplicationModal, TL("AI")) = MsgBoxResult.Yes
                    End If
                    tInput.bFrequencyDomain = bFD
                    ' For systems, the group text is the formula returned by the dialog.
                    tInput.sFrequencyDomain = If(tInput.bFrequencyDomain, tInput.sFormula, "")
                    If tInput.bFrequencyDomain Then tInput.nFrequencyDomain = matInputs.Length

                    For i = 0 To aoSystems.Length - 1
                        tInput.oSystem = aoSystems(i)
                        If Not tInput.bFrequencyDomain Then
                            tInput.nFrequencyDomain = matInputs.Length
                        End If
                        ' Each system is added with its per-input add event raised.
                        AddSystem(tInput, False, 0, True)
                    Next i

                    If tInput.bFrequencyDomain Then
                        InitData(mbShowLong)
                        RaiseEvent AddNewInput(True)
                    End If

                End If

                frmSelect.Dispose()
            End If

        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, True)

        End Try

    End Sub

#End Region


#Region "Symbol/Commodity Group/Filter"

    ''' <summary>
    ''' Deletes the selected grid rows. In post-training mode, a genetic algorithm first drops its
    ''' knowledge bases, while other AI types hand removal to RemoveListOfInputs.
    ''' </summary>
    Private Sub cmdDelete_Click(sender As Object, e As EventArgs) Handles cmdDelete.Click

        Dim sError As String = String.Empty

        Try

            Dim i As Integer, anRows() As Integer

            Dim colInputs As New Collection

            ' This branch does not look at the selection; handlers of RemoveListOfInputs decide
            ' what is removed.
            If mnAIType <> enuAIType.eGeneticAlgorithm AndAlso mbPostTraining Then
                RaiseEvent RemoveListOfInputs()
            Else

                If tdbAIEditor.SelectedRows.Count > 0 Then

                    ' Knowledge bases are dropped before the inputs are removed.
                    If mnAIType = enuAIType.eGeneticAlgorithm AndAlso mbPostTraining Then
                        RaiseEvent DeleteKBs(True, False)
                    End If

                    ' The selected row entries are copied into a plain array for
                    ' DeleteSelectedInputs.
                    ReDim anRows(tdbAIEditor.SelectedRows.Count - 1)
                    For i = 0 To tdbAIEditor.SelectedRows.Count - 1
                        anRows(i) = tdbAIEditor.SelectedRows.Item(i)
                    Next i

                    DeleteSelectedInputs(anRows)

                Else
                    MsgBox(TL("Select one input to delete!"),
                           MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Exclamation, TL("AI"))
                End If
            End If

        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, True)

        End Try

    End Sub

    ''' <summary>
    ''' Adds the single Symbol gene, which is allowed only for a genetic algorithm without data
    ''' filters.
    ''' </summary>
    Private Sub mnuSymbol_Click(sender As Object, e As EventArgs) Handles mnuSymbol.Click

        Dim sError As String = String.Empty

        Try

            If mnAIType <> enuAIType.eGeneticAlgorithm OrElse mbDataFilters Then Exit Sub

            ' Prevent having more than one Symbol Gene
            For i As Integer = 0 To matInputs.Length - 1
                ' At most one Symbol gene is allowed; any existing one blocks the add.
                If matInputs(i).nType = enuAIMeasurementType.enuSymbol Then
                    MsgBox(TL("Ony one Symbol gene can be specified!"),
                   MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Exclamation, TL("AI"))
                    Exit Sub
                End If
            Next

            Dim tInput As New TypeInput
            ' The Symbol gene has a fixed formula and no condition, and it is never in a
            ' frequency-domain group.
            tInput.sFormula = "SYMBOL"
            tInput.sCondition = ""
            tInput.bDynamic = True
            tInput.bRequired = False
            tInput.tBinSettings.Initialize()
            tInput.bFrequencyDomain = False
            tInput.sFrequencyDomain = ""
            ' The gene's group number is its own position, which is the current input count.
            tInput.nFrequencyDomain = matInputs.Length
            AddSymbolOrGroupOrFilter(tInput, enuAIMeasurementType.enuSymbol, True)

        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, True)

        End Try

    End Sub

    ''' <summary>
    ''' Adds the single Commodity Group gene under the same rules as the Symbol gene.
    ''' </summary>
    Private Sub mnuGroup_Click(sender As Object, e As EventArgs) Handles mnuGroup.Click

        Dim sError As String = String.Empty

        Try

            If mnAIType <> enuAIType.eGeneticAlgorithm OrElse mbDataFilters Then Exit Sub

            ' Prevent having more than one Group Gene
            For i As Integer = 0 To matInputs.Length - 1
                ' At most one Group gene is allowed; any existing one blocks the add.
                If matInputs(i).nType = enuAIMeasurementType.enuGroup Then
                    MsgBox(TL("Ony one Commodity Group gene can be specified!"),
                   MsgBoxStyle.ApplicationModal Or MsgBoxStyle.Exclamation, TL("AI"))
                    Exit Sub
                End If
            Next

            Dim tInput As New TypeInput
            ' The Group gene has a fixed formula, no condition and no frequency-domain group; it
            ' takes the current count as its group number.
            tInput.sFormula = "COMMODITY GROUP"
            tInput.sCondition = ""
            tInput.bDynamic = True
            tInput.bRequired = False
            tInput.tBinSettings.Initialize()
            tInput.bFrequencyDomain = False
            tInput.sFrequencyDomain = ""
            tInput.nFrequencyDomain = matInputs.Length
            AddSymbolOrGroupOrFilter(tInput, enuAIMeasurementType.enuGroup, True)

        Catch exception As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)

            LogError(exception, Err.Number, Err.Description, exception.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, True)

        End Try

    End Sub

#End Region


End Class
