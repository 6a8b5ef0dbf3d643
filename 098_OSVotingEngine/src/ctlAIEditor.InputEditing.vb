' Adds, edits and deletes the inputs of the AI editor grid, keeping two parallel stores in step:
' the data view mdvAIEditor that backs the grid, and the 1-based matInputs array whose unused
' element 0 makes grid row n correspond to matInputs(n + 1). System, symbol, group and filter
' inputs are written straight in. Measurement and boolean inputs are first saved as a temporary
' VBA function script and compiled. No row is added if compilation fails, and the script is
' deleted afterwards either way. After each change an AddNewInput event is raised. In
' genetic-algorithm post-training, non-dynamic mode, an AddInput event carrying the new input goes
' out as well. Deletion rebuilds the whole input list, renumbers it and reloads the grid through
' InitData.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports C1.Win.C1TrueDBGrid
Imports EldeLin
Imports EldeLin.modOTError
Imports OSUtility

Partial Public Class ctlAIEditor
    Inherits EldeLin.ctlBase

    'Events
    Public Event DeleteInputs As DeleteInputsEventHandler

    ''' <summary>
    ''' Builds the grid text for a system input. When bEdit is False it appends a new row numbered
    ''' one past the last input and grows matInputs. When bEdit is True it overwrites grid row nRow
    ''' and matInputs(nRow + 1), updating only the Input and Symbol columns. Unlike measurements and
    ''' booleans, nothing is compiled.
    ''' </summary>
    Private Sub AddSystem(tInput As OSUtility.TypeInput, bEdit As Boolean, nRow As Integer, bRaiseIndividualAddEvent As Boolean)

        Dim dvr As DataRowView
        Dim nNumInputs As Integer

        If Not bEdit Then

            ' Only new entries are forced to the system type; an edited input keeps whatever nType
            ' it already carries.
            tInput.nType = OSUtility.enuAIMeasurementType.enuSystem

            dvr = mdvAIEditor.AddNew()

            ' Example: matInputs of length 4 holds inputs 1..3 in elements 1..3, so the new row
            ' gets Number 4.
            nNumInputs = matInputs.Length - 1  'Subtract for the 0 element - will become 1-based

            dvr("Number") = nNumInputs + 1

        End If

        'Add pieces from the system to the formula string in order
        'to display it in the grid
        Dim sFormula As String = tInput.sFormula
        If tInput.oSystem IsNot Nothing Then
            With tInput.oSystem
                'Add any parameters from the system
                Dim i As Integer
                ' Proprietary systems and systems without parameters keep the bare formula.
                ' Example: formula "X" with parameter values 10 and 20 becomes "X(10, 20)".
                If Not .Proprietary AndAlso .NumParameters > 0 Then
                    sFormula &= "("
                    For i = 0 To .NumParameters - 1
                        sFormula &= .ParameterValue(i) & ", "
                    Next
                    ' At least one ", " was appended because NumParameters > 0, so cutting two
                    ' characters cannot underflow.
                    sFormula = sFormula.Substring(0, sFormula.Length - 2) 'Remove trailing ", "
                    sFormula &= ")"
                End If
            End With
        End If

        'Add tolerance if necessary
        If tInput.nTolerance > 0 Then
            ' Example: tolerance 5 turns "X(10, 20)" into "X(10, 20)[5]"; a zero or negative
            ' tolerance adds nothing.
            sFormula &= "[" & tInput.nTolerance & "]"
        End If

        If bEdit Then

            'Editing
            matInputs(nRow + 1) = tInput
            ' mdvAIEditor is indexed by the zero-based grid row, whereas matInputs is offset by
            ' one for the unused element 0.
            dvr = mdvAIEditor.Item(nRow)
            dvr("Input") = sFormula
            If tInput.sSymbol Is Nothing Then
                dvr("Symbol") = ""
            Else
                dvr("Symbol") = tInput.sSymbol
            End If
            dvr.EndEdit()

            matInputs(nRow + 1) = tInput

        Else

            'Adding new row
            dvr("Input") = sFormula
            If tInput.sSymbol Is Nothing Then
                dvr("Symbol") = ""
            Else
                dvr("Symbol") = tInput.sSymbol
            End If
            ' Timeframe, Dynamic, Signal and the type-specific columns are filled only for new
            ' rows; an edit leaves them as they were.
            dvr("Timeframe") = TimeframeToString(tInput.nTimeframe)
            dvr("Dynamic") = tInput.bDynamic

            ' Any signal value other than Long or Short is displayed as "Both".
            Select Case tInput.nSignal
                Case OSUtility.enuAISignalType.enuLong
                    dvr("Signal") = "Long"
                Case OSUtility.enuAISignalType.enuShort
                    dvr("Signal") = "Short"
                Case Else
                    dvr("Signal") = "Both"
            End Select

            ' Requirement and frequency-domain columns exist only for the genetic-algorithm
            ' editor; the binning columns below are used only for the neural-net editor.
            If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm Then
                dvr("Req") = tInput.bRequired
                dvr("FrequencyDomain") = tInput.bFrequencyDomain
                dvr("FDParent") = tInput.nFrequencyDomain
            End If

            If mnAIType = OSUtility.enuAIType.eNeuralNet Then
                dvr("Method") = tInput.tBinSettings.nBinningMethod
                dvr("BinsSamples") = tInput.tBinSettings.nNumBinsSamples
                dvr("Min") = tInput.tBinSettings.fMinBin
                dvr("Max") = tInput.tBinSettings.fMaxBin
                dvr("BinsSize") = tInput.tBinSettings.nNumBinsSize
                dvr("Custom") = tInput.tBinSettings.sCustomBoundaries
            End If

            ' Commits the new row before matInputs grows, so the view count and the number of
            ' stored inputs match again once this branch ends.
            dvr.EndEdit()

            ' ReDim Preserve keeps existing inputs and adds exactly one slot at index nNumInputs +
            ' 1.
            ReDim Preserve matInputs(nNumInputs + 1)

            ' nNumber is set to the same value as the grid's Number column so the two stores can
            ' be matched later.
            tInput.nNumber = nNumInputs + 1
            matInputs(nNumInputs + 1) = tInput

        End If ' bEdit

        'If we are in the Consensus Marginal AI od XBM and Post training, need to add to the chart directly instead
        'of re-initializing the chart
        If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso mbPostTraining AndAlso Not mbDynamic Then

            ' When bRaiseIndividualAddEvent is False, neither event is raised in this mode.
            If bRaiseIndividualAddEvent Then
                RaiseEvent AddNewInput(False)
            End If

            If bRaiseIndividualAddEvent Then
                RaiseEvent AddInput(New OSUtility.TypeInput() {tInput})
            End If

        Else

            ' Outside that mode AddNewInput(True) is raised whatever bRaiseIndividualAddEvent
            ' says.
            RaiseEvent AddNewInput(True)

        End If

    End Sub

    ''' <summary>
    ''' Returns True when the formula compiled or compilation was skipped. On a compile error no row
    ''' is added and False is returned. bCompileOnly validates the formula without adding it,
    ''' bSkipCompile bypasses the VBA step entirely, and bFailSilent suppresses the error dialog.
    ''' </summary>
    Private Function AddMeasurement(tInput As OSUtility.TypeInput, bEdit As Boolean, nInput As Integer, bCompileOnly As Boolean, Optional bSkipCompile As Boolean = False, Optional bFailSilent As Boolean = False, Optional bRaiseIndividualAddEvent As Boolean = True) As Boolean

        'Measurement
        Dim dvr As DataRowView
        Dim nNumInputs As Integer
        Dim sFileNPROJ As String
        Dim sMsg As String
        Dim sIndicatorBaseName As String

        ' Read before any change so both the script name and the new row number derive from the
        ' same count.
        nNumInputs = matInputs.Length - 1 'Subtract for the 0 element - will become 1-based

        ' The script name is the base name plus the input number. An edit uses nInput; a new input
        ' uses the next number, e.g. 4 when three inputs exist.
        sIndicatorBaseName = msVBABaseName & CInt(IIf(bEdit, nInput, nNumInputs + 1))

        'Must replace \r\n because it creates new lines in the folding editor (weird)
        tInput.sFormula = tInput.sFormula.Replace(vbNewLine, " ")
        Dim bCompileError As Boolean

        ' With bSkipCompile set, bCompileError stays False and the input is accepted as given.
        If Not bSkipCompile Then
            ' Attempt to compile it.
            If mnAIType = OSUtility.enuAIType.eNeuralNet Then

                'Measurements do not matter for MachineLearning - just delete and re-create
                ' Delete function script if previously vetted as a boolean.
                OSVBA.CIDE.DeleteScript(sIndicatorBaseName, enumVBAScriptType.enuBoolFunc, msProject)
                ' Delete binning script previously vetted as Public or Private.
                OSVBA.CIDE.DeleteScript(sIndicatorBaseName, enumVBAScriptType.enuFloatFunc, msProject)
                ' The formula becomes the body of a float-returning function, as "Return
                ' <formula>".
                OSVBA.CIDE.SaveScript(enumVBAScriptType.enuFloatFunc, msProject, sIndicatorBaseName, "Return " & tInput.sFormula, True)
                ' The check below treats a non-blank sFileNPROJ after this call as a compile
                ' failure.
                OSVBA.CIDE.GetInstance().Compile(enuVBACompileProject.enuCompileStrategies, msProject, False, False, False, False, Date.MinValue, sFileNPROJ)
            Else
                ' Outside the neural-net editor the old float script is removed only when editing,
                ' before the new text is saved.
                If bEdit Then
                    OSVBA.CIDE.DeleteScript(sIndicatorBaseName, enumVBAScriptType.enuFloatFunc, msProject)
                End If
                OSVBA.CIDE.SaveScript(enumVBAScriptType.enuFloatFunc, msProject, sIndicatorBaseName, "Return " & tInput.sFormula, True)
                OSVBA.CIDE.GetInstance().Compile(enuVBACompileProject.enuCompileStrategies, msProject, False, False, False, False, Date.MinValue, sFileNPROJ)
            End If

            ' A Nothing or whitespace-only value counts as success.
            bCompileError = sFileNPROJ IsNot Nothing AndAlso sFileNPROJ.Trim.Length > 0
        End If

        If bCompileError Then

            If Not bFailSilent Then
                ' Report on errors and delete versions that did compile.
                Dim aVBAErrors As OSVBA.CIDE.VBAErrorMsg() = OSVBA.CIDE.GetFailedFileVBAErrorMsg(sFileNPROJ)

                ' Failed scripts are deleted before the message is built from the same error list.
                OSVBA.CIDE.DeleteFailedScripts(aVBAErrors, enumVBAScriptType.enuFloatFunc, msProject)
                sMsg = OSVBA.CIDE.ConvertErrorMsgIntoString(aVBAErrors, False, True, msProject)
                MsgBox(TL("This measurement input has compiling errors: %1", vbNewLine & sMsg & vbNewLine), MsgBoxStyle.Exclamation, TL("Compile error"))
            End If

        ElseIf Not bCompileOnly Then

            ' bEdit only affects the script name and the delete-before-save step; this branch
            ' always appends a new row.
            tInput.nTolerance = -1 'Tolerance no longer used, but 'nTolerance' will still be saved to signal meta-data file under Combination & Consensus Matrix
            tInput.nType = OSUtility.enuAIMeasurementType.enuMeasurement
            dvr = mdvAIEditor.AddNew()

            dvr("Number") = nNumInputs + 1
            dvr("Input") = tInput.sFormula
            ' The Condition column is filled only for the conditional-learning editor.
            If mnAIType = OSUtility.enuAIType.eConditionalLearning Then
                dvr("Condition") = tInput.sCondition
            End If
            If tInput.sSymbol Is Nothing Then
                dvr("Symbol") = ""
            Else
                dvr("Symbol") = tInput.sSymbol
            End If
            dvr("Timeframe") = TimeframeToString(tInput.nTimeframe)
            dvr("Dynamic") = tInput.bDynamic

            Select Case tInput.nSignal
                Case OSUtility.enuAISignalType.enuLong
                    dvr("Signal") = "Long"
                Case OSUtility.enuAISignalType.enuShort
                    dvr("Signal") = "Short"
                Case Else
                    dvr("Signal") = "Both"
            End Select

            If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm Then
                dvr("Req") = tInput.bRequired
                dvr("FrequencyDomain") = tInput.bFrequencyDomain
                dvr("FDParent") = tInput.nFrequencyDomain
            End If

            If mnAIType = OSUtility.enuAIType.eNeuralNet Then
                dvr("Method") = tInput.tBinSettings.nBinningMethod
                dvr("BinsSamples") = tInput.tBinSettings.nNumBinsSamples
                dvr("Min") = tInput.tBinSettings.fMinBin
                dvr("Max") = tInput.tBinSettings.fMaxBin
                dvr("BinsSize") = tInput.tBinSettings.nNumBinsSize
                dvr("Custom") = tInput.tBinSettings.sCustomBoundaries
            End If

            dvr.EndEdit()

            ReDim Preserve matInputs(nNumInputs + 1)

            tInput.nNumber = nNumInputs + 1
            matInputs(nNumInputs + 1) = tInput

            'If we are in the Consensus Marginal AI or XBM and Post training, need to add to the chart directly instead
            'of re-initializing the chart
            If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso mbPostTraining AndAlso Not mbDynamic Then

                If bRaiseIndividualAddEvent Then
                    RaiseEvent AddNewInput(False)
                End If

                If bRaiseIndividualAddEvent Then
                    RaiseEvent AddInput(New OSUtility.TypeInput() {tInput})
                End If

            Else

                RaiseEvent AddNewInput(True)

            End If

        End If 'bCompileOnly

        ' The temporary script is removed whether compilation succeeded or failed, so only the
        ' stored formula text remains; both branches delete the same float script.
        If Not bSkipCompile Then

            ' Delete the script.
            If mnAIType = OSUtility.enuAIType.eNeuralNet Then
                OSVBA.CIDE.DeleteScript(sIndicatorBaseName, enumVBAScriptType.enuFloatFunc, msProject)
            Else
                OSVBA.CIDE.DeleteScript(sIndicatorBaseName, enumVBAScriptType.enuFloatFunc, msProject)
            End If

        End If

        Return Not bCompileError

    End Function

    ''' <summary>
    ''' Adds a symbol, group or filter input with the type given by the caller. It does not compile,
    ''' leaves the Symbol column blank, sets no binning columns, and always returns True.
    ''' </summary>
    Private Function AddSymbolOrGroupOrFilter(tInput As OSUtility.TypeInput, nMeasurementType As OSUtility.enuAIMeasurementType, bRaiseIndividualAddEvent As Boolean) As Boolean

        'Symbol or Group or Filter
        Dim dvr As DataRowView
        Dim nNumInputs As Integer

        nNumInputs = matInputs.Length - 1 'Subtract for the 0 element - will become 1-based

        tInput.nTolerance = -1 'Tolerance no longer used
        tInput.nType = nMeasurementType
        dvr = mdvAIEditor.AddNew()

        ' Same numbering as the other add paths: one past the highest stored input.
        dvr("Number") = nNumInputs + 1
        dvr("Input") = tInput.sFormula
        dvr("Symbol") = ""
        dvr("Timeframe") = TimeframeToString(tInput.nTimeframe)
        dvr("Dynamic") = tInput.bDynamic

        Select Case tInput.nSignal
            Case OSUtility.enuAISignalType.enuLong
                dvr("Signal") = "Long"
            Case OSUtility.enuAISignalType.enuShort
                dvr("Signal") = "Short"
            Case Else
                dvr("Signal") = "Both"
        End Select

        If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm Then
            dvr("Req") = tInput.bRequired
            dvr("FrequencyDomain") = tInput.bFrequencyDomain
            dvr("FDParent") = tInput.nFrequencyDomain
        End If

        dvr.EndEdit()

        ' Grows matInputs by one so its last element matches the row just committed.
        ReDim Preserve matInputs(nNumInputs + 1)
        tInput.nNumber = nNumInputs + 1
        matInputs(nNumInputs + 1) = tInput

        'If we are in the Consensus Marginal AI and Post training, need to add to the chart directly instead
        'of re-initializing the chart
        If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso mbPostTraining AndAlso Not mbDynamic Then

            If bRaiseIndividualAddEvent Then
                RaiseEvent AddNewInput(False)
            End If

            If bRaiseIndividualAddEvent Then
                RaiseEvent AddInput(New OSUtility.TypeInput() {tInput})
            End If

        Else

            RaiseEvent AddNewInput(True)

        End If

        Return True

    End Function

    ''' <summary>
    ''' For conditional learning, requires exactly one selected row that maps to a stored input,
    ''' then opens the formula builder on that input's condition. In the genetic-algorithm editor
    ''' the button instead runs the import handler.
    ''' </summary>
    Private Sub cmdCondition_Click(sender As Object, e As System.EventArgs) Handles cmdCondition.Click
        Dim sStackTrace As String = String.Empty

        Try
            If mnAIType = OSUtility.enuAIType.eConditionalLearning Then
                Dim s As String = TL("Select one variable to add a condition for")
                If tdbAIEditor.SelectedRows.Count <> 1 Then
                    MsgBox(s, MsgBoxStyle.Exclamation, TL("Consensus"))
                    Exit Sub
                Else
                    Dim nRow As Integer = tdbAIEditor.SelectedRows(0)
                    ' Rows at or past matInputs.Length - 1 have no stored input. Example: three
                    ' inputs give length 4, so only rows 0..2 are accepted.
                    If nRow >= matInputs.Length - 1 Then
                        MsgBox(s, MsgBoxStyle.Exclamation, TL("Consensus"))
                        Exit Sub
                    Else
                        Dim i As OSUtility.TypeInput = matInputs(nRow + 1)

                        'Open Formula Builder
                        Dim ff As New OSVBA.frmFormulaBuilder
                        ' The dialog title shows the 1-based input number, matching the grid's
                        ' Number column.
                        ff.Initialize("Edit Condition " & nRow + 1, Editor.Enums.UserType.NormalUser)
                        ff.ShowSaveToLibraryButton = False
                        ff.ShowSymbolButton = False
                        ff.FormulaText = i.sCondition

                        'Show the form
                        If ff.ShowDialog = Windows.Forms.DialogResult.OK Then

                            i.sCondition = ff.FormulaText

                            ' A non-blank condition is compiled and stored through AddBoolean; a
                            ' blank one simply clears it without compiling.
                            If i.sCondition.Trim.Length > 0 Then
                                ' Arguments: edit mode, grid row nRow, compile the condition text,
                                ' store it (not compile-only), no skip, not silent, raise events.
                                AddBoolean(i, True, nRow, True, False, False, False, True)
                            Else
                                ' Clearing writes the blank condition to both the grid row and
                                ' matInputs(nRow + 1), then raises AddNewInput(True).
                                Dim dvr As DataRowView = mdvAIEditor(nRow)
                                dvr("Condition") = ""
                                dvr.EndEdit()
                                matInputs(nRow + 1) = i
                                RaiseEvent AddNewInput(True)
                            End If

                        End If

                        ' The dialog is disposed whether or not the user confirmed.
                        ff.Dispose()

                    End If
                End If

            ElseIf mnAIType = OSUtility.enuAIType.eGeneticAlgorithm Then
                mnuImport_Click(Nothing, Nothing) 'Consensus Marginal AI Editor is used for triggers and filters
            End If

        Catch e2 As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
            LogError(e2, Err.Number, Err.Description, e2.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Compiles and stores a boolean input, or its condition when bCondition is True. It works like
    ''' AddMeasurement, but with a boolean function script. When editing, grid row nInput and
    ''' matInputs(nInput + 1) are updated in place, covering the Input, Condition and Symbol
    ''' columns.
    ''' </summary>
    Private Function AddBoolean(tInput As OSUtility.TypeInput, bEdit As Boolean, nInput As Integer, bCondition As Boolean, bCompileOnly As Boolean, Optional bSkipCompile As Boolean = False, Optional bFailSilent As Boolean = False, Optional bRaiseAddEvent As Boolean = True) As Boolean

        'Condition or Boolean
        Dim dvr As DataRowView
        Dim nNumInputs As Integer
        Dim sIndicatorBaseName As String
        Dim sFileNPROJ As String
        Dim sMsg As String
        Dim sFormula As String

        nNumInputs = matInputs.Length - 1 'Subtract for the 0 element - will become 1-based

        ' Drops the last four characters of the base name before appending "Condition". Example:
        ' "ABCDWXYZ" with input 3 gives "ABCDCondition3".
        If bCondition Then
            'Script name is ConditionXX instead of BooleanXX for Triggers
            sIndicatorBaseName = msVBABaseName.Remove(msVBABaseName.Length - 4) & "Condition" & CInt(IIf(bEdit, nInput, nNumInputs + 1))
            'Must replace \r\n because it creates new lines in the folding editor (weird)
            tInput.sCondition = tInput.sCondition.Replace(vbNewLine, " ")
            sFormula = tInput.sCondition
        Else
            sIndicatorBaseName = msVBABaseName & CInt(IIf(bEdit, nInput, nNumInputs + 1))
            'Must replace \r\n because it creates new lines in the folding editor (weird)
            tInput.sFormula = tInput.sFormula.Replace(vbNewLine, " ")
            sFormula = tInput.sFormula
        End If

        Dim bCompileError As Boolean

        ' Same compile step as for measurements, but the script is saved as a boolean function.
        If Not bSkipCompile Then
            If mnAIType = OSUtility.enuAIType.eNeuralNet Then

                'Measurements do not matter for MachineLearning - just delete and re-create
                ' Delete function script if previously vetted as a boolean.
                OSVBA.CIDE.DeleteScript(sIndicatorBaseName, enumVBAScriptType.enuBoolFunc, msProject)
                ' Delete binning script previously vetted as Public or Private.
                OSVBA.CIDE.DeleteScript(sIndicatorBaseName, enumVBAScriptType.enuFloatFunc, msProject)
                OSVBA.CIDE.SaveScript(enumVBAScriptType.enuBoolFunc, msProject, sIndicatorBaseName, "Return " & sFormula, True)
                OSVBA.CIDE.GetInstance().Compile(enuVBACompileProject.enuCompileStrategies, msProject, False, False, False, False, Date.MinValue, sFileNPROJ)
            Else
                If bEdit Then
                    OSVBA.CIDE.DeleteScript(sIndicatorBaseName, enumVBAScriptType.enuBoolFunc, msProject)
                End If
                OSVBA.CIDE.SaveScript(enumVBAScriptType.enuBoolFunc, msProject, sIndicatorBaseName, "Return " & sFormula, True)
                OSVBA.CIDE.GetInstance().Compile(enuVBACompileProject.enuCompileStrategies, msProject, False, False, False, False, Date.MinValue, sFileNPROJ)
            End If

            ' As for measurements, a non-blank sFileNPROJ means the compile failed.
            bCompileError = sFileNPROJ IsNot Nothing AndAlso sFileNPROJ.Trim.Length > 0
        End If

        If bCompileError Then
            If Not bFailSilent Then
                ' Report on errors and delete versions that did compile.
                Dim aVBAErrors As OSVBA.CIDE.VBAErrorMsg() = OSVBA.CIDE.GetFailedFileVBAErrorMsg(sFileNPROJ)

                ' Only boolean scripts are purged here, matching the script type saved above.
                OSVBA.CIDE.DeleteFailedScripts(aVBAErrors, enumVBAScriptType.enuBoolFunc, msProject)
                sMsg = OSVBA.CIDE.ConvertErrorMsgIntoString(aVBAErrors, False, True, msProject)
                MsgBox(TL("This boolean input has compiling errors: %1", vbNewLine & sMsg & vbNewLine), MsgBoxStyle.Exclamation, TL("Compile error"))
            End If

        ElseIf Not bCompileOnly Then

            ' nInput is the zero-based grid row here, the value cmdCondition_Click passes as nRow.
            If bEdit Then

                dvr = mdvAIEditor.Item(nInput)
                dvr("Input") = tInput.sFormula
                If mnAIType = OSUtility.enuAIType.eConditionalLearning Then
                    dvr("Condition") = tInput.sCondition
                End If
                If tInput.sSymbol Is Nothing Then
                    dvr("Symbol") = ""
                Else
                    dvr("Symbol") = tInput.sSymbol
                End If
                dvr.EndEdit()

                matInputs(nInput + 1) = tInput

            Else

                ' New booleans get the same default tolerance and numbering as measurements.
                tInput.nTolerance = -1 'Tolerance no longer used
                tInput.nType = OSUtility.enuAIMeasurementType.enuBoolean
                dvr = mdvAIEditor.AddNew()

                dvr("Number") = nNumInputs + 1
                dvr("Input") = tInput.sFormula
                If tInput.sSymbol Is Nothing Then
                    dvr("Symbol") = ""
                Else
                    dvr("Symbol") = tInput.sSymbol
                End If
                dvr("Timeframe") = TimeframeToString(tInput.nTimeframe)
                dvr("Dynamic") = tInput.bDynamic

                Select Case tInput.nSignal
                    Case OSUtility.enuAISignalType.enuLong
                        dvr("Signal") = "Long"
                    Case OSUtility.enuAISignalType.enuShort
                        dvr("Signal") = "Short"
                    Case Else
                        dvr("Signal") = "Both"
                End Select

                If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm Then
                    dvr("Req") = tInput.bRequired
                    dvr("FrequencyDomain") = tInput.bFrequencyDomain
                    dvr("FDParent") = tInput.nFrequencyDomain
                End If

                If mnAIType = OSUtility.enuAIType.eNeuralNet Then
                    dvr("Method") = tInput.tBinSettings.nBinningMethod
                    dvr("BinsSamples") = tInput.tBinSettings.nNumBinsSamples
                    dvr("Min") = tInput.tBinSettings.fMinBin
                    dvr("Max") = tInput.tBinSettings.fMaxBin
                    dvr("BinsSize") = tInput.tBinSettings.nNumBinsSize
                    dvr("Custom") = tInput.tBinSettings.sCustomBoundaries
                End If

                dvr.EndEdit()

                ReDim Preserve matInputs(nNumInputs + 1)

                tInput.nNumber = nNumInputs + 1
                matInputs(nNumInputs + 1) = tInput

            End If

            'If we are in the Consensus Marginal AI and Post training, need to add to the chart directly instead
            'of re-initializing the chart
            If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso mbPostTraining AndAlso Not mbDynamic Then

                If bRaiseAddEvent Then
                    RaiseEvent AddNewInput(False)
                End If

                If bRaiseAddEvent Then
                    RaiseEvent AddInput(New OSUtility.TypeInput() {tInput})
                End If

            Else

                RaiseEvent AddNewInput(True)

            End If

        End If

        ' The temporary boolean script is deleted after the result is known, whatever the outcome.
        If Not bSkipCompile Then

            ' Delete the script.
            If mnAIType = OSUtility.enuAIType.eNeuralNet Then

                OSVBA.CIDE.DeleteScript(sIndicatorBaseName, enumVBAScriptType.enuBoolFunc, msProject)

            Else

                OSVBA.CIDE.DeleteScript(sIndicatorBaseName, enumVBAScriptType.enuBoolFunc, msProject)

            End If

        End If

        Return Not bCompileError

    End Function

    ''' <summary>
    ''' Maps the selected grid rows to input numbers and copies the surviving inputs into a new list
    ''' numbered 1..n. Frequency-domain parents are reassigned, then the grid is reloaded through
    ''' InitData. In genetic-algorithm post-training, non-dynamic mode, DeleteInputs receives every
    ''' removed number.
    ''' </summary>
    Private Sub DeleteSelectedInputs(anSelectedRows As Integer())

        Dim anInputsToDelete As New List(Of Integer)
        Dim dvr As DataRowView
        Dim nInputNumber As Integer
        Dim nRow As Integer
        Dim nInput As Integer

        goMouse.Busy()

        ' Sorts the caller's array in place.
        Array.Sort(anSelectedRows)

        ' One slot per selected row; a row outside the view leaves its slot at 0.
        Dim anInputsGrid(anSelectedRows.Length - 1) As Integer
        ' Element 0 is a placeholder, so surviving inputs start at index 1, as in matInputs.
        Dim atInputs(0) As OSUtility.TypeInput
        Dim nFrequencyDomainParent As Integer = 0
        Dim nPreviousFrequencyDomain As Integer = 0
        Dim colInputs As Collection

        'Get the numbers of all the inputs listed in the ConsensusMatrix grid
        For nInput = 0 To anSelectedRows.Length - 1
            nRow = anSelectedRows(nInput)
            If nRow >= 0 And nRow < mdvAIEditor.Count Then
                dvr = mdvAIEditor.Item(nRow)
                ' In the genetic-algorithm editor without data filters, selecting a
                ' frequency-domain row selects its parent's number, so the whole group goes.
                If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters AndAlso CBool(dvr("FrequencyDomain")) Then
                    anInputsGrid(nInput) = CInt(dvr("FDParent"))
                Else
                    anInputsGrid(nInput) = CInt(dvr("Number"))
                End If
            End If
        Next nInput

        'Keep the inputs that are to be deleted and remove them from matInputs
        For nInput = 1 To matInputs.Length - 1
            ' Same mapping applied to the stored inputs: a frequency-domain member is matched
            ' through its parent number.
            If matInputs(nInput).bFrequencyDomain AndAlso mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters Then
                nInputNumber = matInputs(nInput).nFrequencyDomain
            Else
                nInputNumber = matInputs(nInput).nNumber
            End If
            If anInputsGrid.Contains(nInputNumber) Then
                'This input is to be deleted, but all Frequency Domains must be deleted with it
                If matInputs(nInput).bFrequencyDomain AndAlso
                        Not anInputsGrid.Contains(matInputs(nInput).nNumber) Then 'Need to add the number to be deleted to the array
                    ReDim Preserve anInputsGrid(anInputsGrid.Length)
                    anInputsGrid(anInputsGrid.Length - 1) = matInputs(nInput).nNumber
                End If
            Else
                'This input is -not- to be deleted
                ReDim Preserve atInputs(atInputs.Length)
                atInputs(atInputs.Length - 1) = matInputs(nInput)
                ' Survivors are renumbered by position, closing the gaps left by deleted inputs.
                atInputs(atInputs.Length - 1).nNumber = atInputs.Length - 1
                ' A new group starts at any non-frequency-domain input, or where nFrequencyDomain
                ' rises above the previous input's. Example: old inputs 4 and 5, both with parent
                ' 4, kept as new numbers 2 and 3, both get parent 2.
                If Not atInputs(atInputs.Length - 1).bFrequencyDomain OrElse matInputs(nInput).nFrequencyDomain > nPreviousFrequencyDomain Then 'Encountered a new parent input
                    nFrequencyDomainParent = atInputs(atInputs.Length - 1).nNumber
                End If
                ' Non-frequency-domain inputs also get nFrequencyDomain set to their own new
                ' number.
                atInputs(atInputs.Length - 1).nFrequencyDomain = nFrequencyDomainParent
            End If
            ' Updated from every input, deleted or kept, so group boundaries follow the original
            ' order.
            nPreviousFrequencyDomain = matInputs(nInput).nFrequencyDomain
        Next nInput

        colInputs = New Collection()
        For nInput = 1 To atInputs.Length - 1
            ' Keys are the 1-based positions as strings, in the renumbered order.
            colInputs.Add(atInputs(nInput), CStr(nInput))
        Next nInput

        InitData(colInputs, mbShowLong)

        ' DeleteInputs goes out before AddNewInput(True), and only in this mode.
        If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso mbPostTraining AndAlso Not mbDynamic Then
            RaiseEvent DeleteInputs(anInputsGrid)
            RaiseEvent AddNewInput(True)
        Else
            RaiseEvent AddNewInput(True)
        End If

        goMouse.Done()

    End Sub

    ''' <summary>
    ''' Formats a timeframe offset for the grid. Example: 2 gives "Current +2", -3 gives "Current
    ''' -3", 0 gives "Current".
    ''' </summary>
    Private Function TimeframeToString(ByVal nTimeframe As Integer) As String

        Dim sTF As String = "Current"
        If nTimeframe > 0 Then
            sTF = sTF & " +" & nTimeframe
        ElseIf nTimeframe < 0 Then
            sTF = sTF & " -" & Math.Abs(nTimeframe)
        End If

        Return sTF

    End Function

    ''' <summary>
    ''' Returns the number of rows in the editor view; if the filter catches an exception, it is
    ''' logged and 0 is returned.
    ''' </summary>
    Public Function Count() As Integer

        Dim nCount As Integer

        Dim sStackTrace As String = String.Empty

        Try

            nCount = mdvAIEditor.Count

        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sStackTrace)
            LogError(e, Err.Number, Err.Description, e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

        Return nCount

    End Function

End Class
