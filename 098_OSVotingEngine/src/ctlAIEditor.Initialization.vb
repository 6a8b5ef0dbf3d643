' Sets up and runs the AI input editor grid for this control. Initialize stores the AI type and
' mode flags in fields, builds and binds the grid, then shows, hides, locks or relabels buttons,
' menus and columns to suit that mode. Inputs are held in matInputs, and grid rows in mdvAIEditor
' point back to them through their Number or FDParent columns. Editing a selected row opens a
' formula or system dialog, can split one entry into several frequency-domain inputs that share
' the parent's number, and passes them to InsertInputs. GetValues copies the grid's edits back
' into matInputs and returns them as a Collection, an array or a SortedList keyed by input number.
Imports EldeLin.modLocalize
Imports OSUtility.modAITypes
Imports EldeLin.CStrategyBlockBase

Partial Public Class ctlAIEditor
    Inherits EldeLin.ctlBase

    ''' <summary>
    ''' Adds the single Filter gene allowed in a genetic-algorithm gene editor. Data-filter mode and
    ''' other AI types ignore the click, and the Filter is refused with a message if any existing
    ''' input already has the enuFilter type.
    ''' </summary>
    Private Sub mnuAddFilter_Click(sender As Object, e As EventArgs) Handles mnuAddFilter.Click
        Const THIS_PROC As String = "mnuAddFilter_Click"
        Dim sErrPosIn As String = String.Empty
        Dim typ As TypeInput

        Try

            If mnAIType <> enuAIType.eGeneticAlgorithm OrElse mbDataFilters Then Exit Sub

            For i As Integer = 0 To matInputs.Length - 1
                If matInputs(i).nType = enuAIMeasurementType.enuFilter Then
                    MsgBox(TL("Ony one Filter gene can be specified!"), MsgBoxStyle.Exclamation, TL("AI"))
                    Exit Sub
                End If
            Next

            ' The filter input gets the fixed formula text "FILTER" and is dynamic, not required
            ' and not frequency domain. nFrequencyDomain takes matInputs.Length, the index just
            ' past the last current slot.
            With typ
                .sFormula = "FILTER"
                .sCondition = ""
                .bDynamic = True
                .bRequired = False

                .tBinSettings.Initialize()

                .bFrequencyDomain = False
                .sFrequencyDomain = ""
                .nFrequencyDomain = matInputs.Length
            End With

            AddSymbolOrGroupOrFilter(typ, enuAIMeasurementType.enuFilter, True)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrPosIn)

            ' The Catch filter runs before the stack unwinds, so the native exception pointers are
            ' still available. Only exceptions the filter accepts reach this handler, and the
            ' position text it writes into sErrPosIn is appended to the logged stack trace.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrPosIn, True)

        End Try

    End Sub

    ''' <summary>
    ''' Double-clicking a row is a shortcut to Edit and works only while the Edit button is visible
    ''' and enabled. Display mode hides that button and delegate mode disables it in Initialize, so
    ''' both ignore double-clicks.
    ''' </summary>
    Private Sub tdbAIEditor_DoubleClick(sender As Object, e As EventArgs) Handles tdbAIEditor.DoubleClick
        Const THIS_PROC As String = "tdbAIEditor_DoubleClick"
        Dim sErrPosIn As String = String.Empty

        Try

            If cmdEdit.Visible AndAlso cmdEdit.Enabled Then
                cmdEdit_Click(sender, e)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrPosIn)

            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrPosIn, True)

        End Try

    End Sub

    ''' <summary>
    ''' Edits the one selected input. Boolean and Measurement inputs go through the formula builder,
    ''' System inputs through the system selection dialog, and Symbol and Group genes are refused. A
    ''' result holding several formulae or systems becomes several inputs, which are passed to
    ''' InsertInputs together.
    ''' </summary>
    Private Sub cmdEdit_Click(sender As Object, e As EventArgs) Handles cmdEdit.Click
        Const THIS_PROC As String = "cmdEdit_Click"
        Dim sErrPosIn As String = String.Empty

        Try
            Dim i As Integer
            Dim iInputIndex As Integer

            Dim frmAI As OSVBA.frmFormulaBuilder
            Dim dr As DialogResult
            Dim typInput As TypeInput
            Dim frmSysSel As frmAISystemSelection
            Dim asFormulae() As String
            Dim sErrText As String
            Dim isFrequencyDomain As Boolean

            ' Post-training genes in the knowledge-base editor cannot be edited, and the click is
            ' ignored without any message.
            If mbKBEditor AndAlso mnAIType = enuAIType.eGeneticAlgorithm AndAlso mbPostTraining Then Exit Sub

            If tdbAIEditor.SelectedRows.Count = 1 Then

                'the datatable data is going to the tdbAIEditor so there is only one to one corresondance

                i = tdbAIEditor.SelectedRows.Item(0)
                ' The grid row is mapped to a matInputs slot through the row's Number column, not
                ' through the row's position.
                iInputIndex = CInt(mdvAIEditor(i).Item("Number"))
                typInput = matInputs(iInputIndex)
                ' A DBNull Symbol cell becomes an empty string for the dialog.
                Dim sSymbol As String = IIf(Convert.IsDBNull(mdvAIEditor(i).Item("Symbol")), "", mdvAIEditor(i).Item("Symbol"))

                Select Case typInput.nType

                    Case enuAIMeasurementType.enuBoolean

                        frmAI = New OSVBA.frmFormulaBuilder
                        frmAI.Initialize("Edit " & IIf(typInput.bFrequencyDomain, "Frequency Domain", "") & " Boolean Input " & iInputIndex, Editor.Enums.UserType.NormalUser)
                        frmAI.ShowSaveToLibraryButton = False
                        ' A frequency-domain input is edited as the full source text kept in
                        ' sFrequencyDomain, not as its own split formula, so the user changes the
                        ' whole multi-formula entry.
                        Dim sFormula As String = IIf(typInput.bFrequencyDomain, typInput.sFrequencyDomain, typInput.sFormula)
                        frmAI.FormulaText = sFormula
                        frmAI.Symbol = sSymbol
                        dr = frmAI.ShowDialog

                        If dr = Windows.Forms.DialogResult.OK Then
                            ' Nothing is rebuilt unless the formula text or the symbol changed.
                            ' The symbol is compared with the stored typInput.sSymbol.
                            If (sFormula <> frmAI.FormulaText) OrElse (typInput.sSymbol <> frmAI.Symbol) Then
                                ' ParseMultiInput splits the text into asFormulae. If it fails and
                                ' leaves sErrText empty, no message is shown and the input stays
                                ' as it was.
                                If ParseMultiInput(frmAI.FormulaText, asFormulae, sErrText) Then
                                    ' Only a genetic-algorithm gene editor with more than one
                                    ' formula asks about frequency domain. Otherwise
                                    ' isFrequencyDomain stays False, so editing a frequency-domain
                                    ' input down to one formula clears its frequency-domain flag.
                                    If mnAIType = enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters AndAlso asFormulae.Length > 1 Then
                                        isFrequencyDomain = (MsgBox(String.Format(FREQUENCY_DOMAIN_MESSAGE, "Boolean"), MsgBoxStyle.YesNo, TL("AI")) = MsgBoxResult.Yes)
                                    End If
                                    ' Example: text that splits into three formulae, with Yes
                                    ' answered, gives three copies of the edited input. Each copy
                                    ' holds one formula, the full text in sFrequencyDomain and the
                                    ' original nNumber in nFrequencyDomain as the shared parent.
                                    Dim atyp(asFormulae.Length - 1) As TypeInput
                                    For m As Integer = 0 To asFormulae.Length - 1
                                        atyp(m) = typInput
                                        atyp(m).bFrequencyDomain = isFrequencyDomain
                                        atyp(m).sFrequencyDomain = IIf(atyp(m).bFrequencyDomain, frmAI.FormulaText, "")
                                        atyp(m).nFrequencyDomain = typInput.nNumber
                                        atyp(m).sFormula = asFormulae(m)
                                        atyp(m).sSymbol = frmAI.Symbol
                                        ' AddBoolean checks each copy before anything is inserted.
                                        ' On the first failure the dialog is disposed and the
                                        ' method leaves without calling InsertInputs, so none of
                                        ' the copies is applied. The copies differ only in the m >
                                        ' 0 argument, which is False for the first one.
                                        If Not AddBoolean(atyp(m), False, iInputIndex, False, True, (m > 0), False, True) Then
                                            frmAI.Dispose()
                                            Exit Sub
                                        End If
                                    Next
                                    InsertInputs(atyp)
                                ElseIf sErrText.Length > 0 Then
                                    MsgBox(TL(sErrText), MsgBoxStyle.Exclamation, TL("AI"))
                                End If
                            End If
                        End If

                        ' This line is reached after OK, Cancel or an unchanged entry. The early
                        ' exits above dispose the dialog themselves.
                        frmAI.Dispose()

                    ' Follows the same flow as the Boolean case, with AddMeasurement checking each
                    ' copy and able to stop the insert.
                    Case enuAIMeasurementType.enuMeasurement

                        frmAI = New OSVBA.frmFormulaBuilder
                        frmAI.Initialize("Edit " & IIf(typInput.bFrequencyDomain, "Frequency Domain", "") & " Measurement Input " & iInputIndex, Editor.Enums.UserType.NormalUser)
                        frmAI.ShowSaveToLibraryButton = False
                        Dim sFormula As String = IIf(typInput.bFrequencyDomain, typInput.sFrequencyDomain, typInput.sFormula)
                        frmAI.FormulaText = sFormula
                        frmAI.Symbol = sSymbol
                        dr = frmAI.ShowDialog

                        If dr = Windows.Forms.DialogResult.OK Then
                            If (sFormula <> frmAI.FormulaText) OrElse (typInput.sSymbol <> frmAI.Symbol) Then
                                If ParseMultiInput(frmAI.FormulaText, asFormulae, sErrText) Then
                                    If mnAIType = enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters AndAlso asFormulae.Length > 1 Then
                                        isFrequencyDomain = (MsgBox(String.Format(FREQUENCY_DOMAIN_MESSAGE, "Measurement"), MsgBoxStyle.YesNo, TL("AI")) = MsgBoxResult.Yes)
                                    End If
                                    Dim atyp(asFormulae.Length - 1) As TypeInput
                                    For m As Integer = 0 To asFormulae.Length - 1
                                        atyp(m) = typInput
                                        atyp(m).bFrequencyDomain = isFrequencyDomain
                                        atyp(m).sFrequencyDomain = IIf(atyp(m).bFrequencyDomain, frmAI.FormulaText, "")
                                        atyp(m).nFrequencyDomain = typInput.nNumber
                                        atyp(m).sFormula = asFormulae(m)
                                        atyp(m).sSymbol = frmAI.Symbol
                                        If Not AddMeasurement(atyp(m), False, iInputIndex, True, (m > 0), False, True) Then
                                            frmAI.Dispose()
                                            Exit Sub
                                        End If
                                    Next
                                    InsertInputs(atyp)
                                ElseIf sErrText.Length > 0 Then
                                    MsgBox(TL(sErrText), MsgBoxStyle.Exclamation, TL("AI"))
                                End If
                            End If
                        End If

                        frmAI.Dispose()

                    Case enuAIMeasurementType.enuSystem, enuAIMeasurementType.enuSystem

                        Dim aSystems() As EldeLin.CSystemBase

                        frmSysSel = New frmAISystemSelection
                        frmSysSel.Initialize(typInput.sFormula, typInput.oSystem, typInput.nTolerance, sSymbol, True)
                        dr = frmSysSel.ShowDialog

                        If dr = Windows.Forms.DialogResult.OK Then
                            frmSysSel.GetValues(typInput.sFormula, aSystems, typInput.nTolerance, typInput.sSymbol)
                            If mnAIType = enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters AndAlso aSystems.Length > 1 Then
                                isFrequencyDomain = (MsgBox(String.Format(FREQUENCY_DOMAIN_MESSAGE, "System"), MsgBoxStyle.YesNo, TL("AI")) = MsgBoxResult.Yes)
                            End If
                            Dim atyp(aSystems.Length - 1) As TypeInput
                            For m As Integer = 0 To aSystems.Length - 1
                                ' One copy is made per system returned by the dialog, and none is
                                ' checked before InsertInputs. A copy differs from the edited
                                ' input only in its system and frequency-domain fields.
                                ' sFrequencyDomain holds typInput.sFormula when frequency domain
                                ' was chosen.
                                atyp(m) = typInput
                                atyp(m).bFrequencyDomain = isFrequencyDomain
                                atyp(m).sFrequencyDomain = IIf(atyp(m).bFrequencyDomain, typInput.sFormula, "")
                                atyp(m).nFrequencyDomain = typInput.nNumber
                                atyp(m).oSystem = aSystems(m)
                            Next
                            InsertInputs(atyp)
                        End If

                        frmSysSel.Dispose()

                    Case enuAIMeasurementType.enuSymbol
                        MsgBox(TL("You cannot edit a SYMBOL gene!"), MsgBoxStyle.Exclamation, TL("AI"))
                    Case enuAIMeasurementType.enuGroup
                        MsgBox(TL("You cannot edit a GROUP gene!"), MsgBoxStyle.Exclamation, TL("AI"))

                End Select

            Else
                ' Both zero and several selected rows end up here, because editing needs exactly
                ' one.
                MsgBox(TL("Select one input to edit!"), MsgBoxStyle.Exclamation, TL("AI"))
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrPosIn)

            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrPosIn, True)

        End Try

    End Sub

    ''' <summary>
    ''' This array overload skips slot 0 and adds each later input to a Collection keyed by its
    ''' array index as text, then calls the full Initialize. An array of length 1 gives an empty
    ''' collection.
    ''' </summary>
    Friend Sub Initialize(ByVal atInputs() As TypeInput, ByVal sProject As String, ByVal sVBABAseName As String, _
        ByVal bDisplay As Boolean, ByVal nAIType As enuAIType, ByVal bDataFilters As Boolean, _
        ByVal bPostTraining As Boolean, ByVal bGADisplayGeneStats As Boolean, ByVal bShowLong As Boolean, _
        ByVal bReset As Boolean, ByVal bDynamic As Boolean, ByVal bKBEditor As Boolean, _
        ByVal anDisabled() As Integer, ByVal delAddParam As DelegateAddStrategyFinderParameter)

        Dim col As New Collection
        For i As Integer = 1 To atInputs.Length - 1
            col.Add(atInputs(i), CStr(i))
        Next

        Initialize(col, sProject, sVBABAseName, bDisplay, nAIType, bDataFilters, _
                bPostTraining, bGADisplayGeneStats, bShowLong, bReset, bDynamic, bKBEditor, anDisabled, delAddParam)

    End Sub

    ''' <summary>
    ''' This overload lacks the gene-stats and knowledge-base flags. It passes the current
    ''' mbGADisplayGeneStats field, so any earlier setting is kept, and it always passes False for
    ''' bKBEditor.
    ''' </summary>
    Public Sub Initialize(ByVal colInputs As Collection, ByVal sProject As String, ByVal sVBABAseName As String, _
                          ByVal bDisplay As Boolean, ByVal nAIType As enuAIType, ByVal bDataFilters As Boolean, _
                          ByVal bPostTraining As Boolean, ByVal bShowLong As Boolean, _
                          ByVal bReset As Boolean, ByVal bDynamic As Boolean, ByVal anDisabled() As Integer, _
                          ByVal delAddParam As DelegateAddStrategyFinderParameter)
        Const THIS_PROC As String = "Initialize"
        Dim sErrPosIn As String = String.Empty

        Try

            Initialize(colInputs, sProject, sVBABAseName, bDisplay, nAIType, bDataFilters, _
                  bPostTraining, mbGADisplayGeneStats, bShowLong, bReset, bDynamic, False, anDisabled, delAddParam)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrPosIn)

            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrPosIn, False)

        End Try

    End Sub

    ''' <summary>
    ''' This is the main setup. Every argument is stored in a field before the grid is built and
    ''' loaded. InitData receives the inputs together with the stored long/short display flag.
    ''' </summary>
    Public Sub Initialize(ByVal colInputs As Collection, ByVal sProject As String, ByVal sVBABAseName As String, _
                          ByVal bDisplay As Boolean, ByVal nAIType As enuAIType, ByVal bDataFilters As Boolean, _
                          ByVal bPostTraining As Boolean, ByVal bGADisplayGeneStats As Boolean, ByVal bShowLong As Boolean, _
                          ByVal bReset As Boolean, ByVal bDynamic As Boolean, ByVal bKBEditor As Boolean, _
                          ByVal anDisabled() As Integer, ByVal delAddParam As DelegateAddStrategyFinderParameter)

        Const THIS_PROC As String = "Initialize"
        Dim sErrPosIn As String = String.Empty

        Try
            Dim sBoolText As String

            mdelAddParam = delAddParam
            msProject = sProject
            msVBABaseName = sVBABAseName
            mnAIType = nAIType
            mbDataFilters = bDataFilters
            mbDisplay = bDisplay
            mbPostTraining = bPostTraining
            mbGADisplayGeneStats = bGADisplayGeneStats
            mbShowLong = bShowLong
            ' Copy/paste starts enabled only when the control is editable, and the delegate check
            ' further down can switch it off again.
            mbCopyPaste = Not bDisplay
            mbDynamic = bDynamic
            mbKBEditor = bKBEditor
            manDisabled = anDisabled

            InitializeDataTables()

            ' The column changes below refer to grid columns by name, so they follow the grid
            ' setup and binding calls.
            InitGrids()
            BindDataTables()
            InitData(colInputs, mbShowLong)

            'set the column captions
            Select Case mnAIType
                Case enuAIType.eNeuralNet
                    sBoolText = "Input"
                Case enuAIType.eGeneticAlgorithm
                    sBoolText = IIf(bDataFilters, "Data Filter", "Gene")
                Case Else
                    sBoolText = "Variable"
            End Select

            ' Gene lists with more than 999 slots get a # column that is 5 wider.
            If mnAIType = enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters AndAlso matInputs.Length > 999 Then
                tdbAIEditor.Splits(0).DisplayColumns("#").Width += 5
            End If

            ' Conditional-learning editors narrow the Input column by 66, but only when it is
            ' wider than 200.
            If mnAIType = enuAIType.eConditionalLearning And tdbAIEditor.Splits(0).DisplayColumns("Input").Width > 200 Then
                tdbAIEditor.Splits(0).DisplayColumns("Input").Width -= 66
            End If

            tdbAIEditor.Columns("Input").Caption = sBoolText

            ' Display mode hides the add, edit and delete buttons, which also turns off
            ' double-click editing.
            cmdDelete.Visible = (Not bDisplay)
            cmdEdit.Visible = (Not bDisplay)
            cmdAdd.Visible = (Not bDisplay)
            ' cmdCondition starts visible only for an editable, pre-training conditional-learning
            ' AI. The block below can then reuse it as an Import button for genetic-algorithm
            ' editors.
            cmdCondition.Visible = (Not bDisplay And mnAIType = enuAIType.eConditionalLearning And Not bPostTraining)

            ' The import menu appears for any genetic-algorithm editor outside the knowledge-base
            ' editor, data filters included.
            mnuImport.Visible = (mnAIType = enuAIType.eGeneticAlgorithm AndAlso Not bKBEditor)

            'cmdCondition is used for Importing data in Genes, but for nothing else yet 
            If mnuImport.Visible AndAlso (Not bDisplay) Then
                cmdCondition.Visible = True
                cmdCondition.Text = "Import"
            End If

            ' remove the measurement menuitem from the add frame options from datafilters
            If bDataFilters Then
                ' After these removals, Measurement is gone for data filters. Symbol and Group
                ' stay only in a genetic-algorithm gene editor.
                mnuAdd.MenuItems.Remove(mnuMeasurement)
                tdbAIEditor.Columns("Req").Caption = "Use"
            End If

            ' remove the gene menuitem from the add button list if not mnAIType = gene
            If (mnAIType <> enuAIType.eGeneticAlgorithm) OrElse (bDataFilters) Then
                mnuAdd.MenuItems.Remove(mnuSymbol)
                mnuAdd.MenuItems.Remove(mnuGroup)
            End If

            ' The Add Filter item stays visible only when the global customer number equals this
            ' one value. mnuAddFilter_Click still checks the AI type on its own.
            If OSUtility.modUtilityMain.goGlobals.CustNum <> 202750 Then mnuAddFilter.Visible = False
            ToolBar1.Visible = Not bDisplay

            If bDisplay Then
                ' The toolbar moves left to the position of the hidden Edit button.
                ToolBar1.Location = New Point(cmdEdit.Location.X, ToolBar1.Location.Y)

                ' Genetic-algorithm display keeps the toolbar but locks the Req column. Other AI
                ' types lock Signal, hide Req and the toolbar, and enable the add-menu items only
                ' when bReset is set.
                If mnAIType = enuAIType.eGeneticAlgorithm Then
                    tdbAIEditor.Splits(0).DisplayColumns("Req").Locked = True
                    tdbAIEditor.Splits(0).DisplayColumns("Req").AllowFocus = False
                Else
                    mnuBoolean.Enabled = bReset
                    mnuMeasurement.Enabled = bReset
                    mnuSystem.Enabled = bReset
                    tdbAIEditor.Splits(0).DisplayColumns("Signal").Locked = True
                    tdbAIEditor.Splits(0).DisplayColumns("Signal").AllowFocus = False
                    tdbAIEditor.Splits(0).DisplayColumns("Req").Visible = False
                    ToolBar1.Visible = False
                End If

                ' In display mode, Symbol, Timeframe and Dynamic are read-only for every AI type.
                tdbAIEditor.Splits(0).DisplayColumns("Symbol").Locked = True
                tdbAIEditor.Splits(0).DisplayColumns("Symbol").AllowFocus = False
                tdbAIEditor.Splits(0).DisplayColumns("Timeframe").Locked = True
                tdbAIEditor.Splits(0).DisplayColumns("Timeframe").AllowFocus = False
                tdbAIEditor.Splits(0).DisplayColumns("Dynamic").Locked = True
                tdbAIEditor.Splits(0).DisplayColumns("Dynamic").AllowFocus = False
            End If

            'setup the disable checkbox which only appears for gene type AIs
            chkDisable.Visible = Not bDisplay AndAlso bPostTraining AndAlso mnAIType = enuAIType.eGeneticAlgorithm
            ' Both checkboxes need an editable, post-training genetic-algorithm editor. Their
            ' enabled state reflects the selection at setup time: Disable needs exactly one
            ' selected row, and Preserve Gene needs at least one.
            chkPreserveGene.Visible = Not bDisplay AndAlso bPostTraining AndAlso mnAIType = enuAIType.eGeneticAlgorithm
            chkDisable.Enabled = tdbAIEditor.SelectedRows.Count = 1
            chkPreserveGene.Enabled = tdbAIEditor.SelectedRows.Count >= 1

            If (mnAIType <> enuAIType.eGeneticAlgorithm) OrElse (mbDataFilters) Then
                ' The frequency-domain grid is shown only in a genetic-algorithm gene editor.
                tdbFrequencyDomain.Visible = False
            End If

            ' When an add-parameter delegate is supplied, adding, editing, deleting and copy/paste
            ' are all switched off and the grid shows a hand cursor.
            If mdelAddParam IsNot Nothing Then
                cmdAdd.Enabled = False
                cmdEdit.Enabled = False
                cmdDelete.Enabled = False
                EnableCopyPaste = False
                tdbAIEditor.Cursor = Cursors.Hand
            End If

            'hack to make the control look ok in the kb editor
            If tdbAIEditor.Height < 229 Then
                ' When the grid is under 229 high, display mode makes it 46 taller. An editable
                ' grid with exactly 10 table rows becomes 4 shorter, and any other row count
                ' leaves the height unchanged.
                If bDisplay Then
                    tdbAIEditor.Height += 46
                ElseIf mdtAIEditor.Rows.Count = 10 Then
                    tdbAIEditor.Height -= 4
                End If
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrPosIn)

            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrPosIn, False)

        End Try

    End Sub

    ''' <summary>
    ''' The inputs with the grid's edits applied, keyed by their number.
    ''' </summary>
    Friend Function GetValues() As SortedList(Of Integer, TypeInput)
        ' The Collection overload fills colInputs. The SortedList indexer overwrites an entry
        ' instead of failing on a repeated nNumber, so the last such input wins.
        Dim colInputs As Collection
        Dim ptInputs As New SortedList(Of Integer, TypeInput)

        GetValues(colInputs)
        For Each tInput As TypeInput In colInputs
            ptInputs(tInput.nNumber) = tInput
        Next

        Return ptInputs
    End Function

    ''' <summary>
    ''' Returns the inputs as an array indexed from 1, matching the Collection. ReDim to Count gives
    ''' Count + 1 slots, and slot 0 keeps its default value. Example: three inputs give an array of
    ''' four, with data in slots 1 to 3.
    ''' </summary>
    Friend Sub GetValues(ByRef atInputs() As TypeInput)

        Dim colInputs As Collection
        GetValues(colInputs)

        ReDim atInputs(colInputs.Count)

        For i As Integer = 1 To colInputs.Count
            atInputs(i) = colInputs.Item(i)
        Next

    End Sub

    ''' <summary>
    ''' Copies the grid's editable columns back into matInputs from slot 1 upward, then builds
    ''' colInputs from those slots, keyed by each input's number as text. A slot with no matching
    ''' row is still added, unchanged.
    ''' </summary>
    Public Sub GetValues(ByRef colInputs As Collection)

        Const THIS_PROC As String = "GetValues"
        Dim sErrPosIn As String = String.Empty

        Try

            colInputs = New Collection

            For i As Integer = 1 To matInputs.Length - 1

                For j As Integer = 0 To mdvAIEditor.Count - 1

                    Dim drv As DataRowView = mdvAIEditor(j)
                    Dim condition As Boolean
                    ' In a genetic-algorithm gene editor, a row matches when its FDParent equals
                    ' the slot's nFrequencyDomain, so the first row of a frequency-domain family
                    ' in the view is used. In every other case the row's Number must equal
                    ' nNumber.
                    If mnAIType = enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters Then
                        condition = CInt(drv.Item("FDParent")) = matInputs(i).nFrequencyDomain
                    Else
                        condition = CInt(drv.Item("Number")) = matInputs(i).nNumber
                    End If

                    If condition Then

                        ' A DBNull Symbol cell leaves the stored symbol unchanged.
                        If Not Convert.IsDBNull(drv.Item("Symbol")) Then
                            matInputs(i).sSymbol = drv.Item("Symbol")
                        End If

                        Dim sTimeframe As String = drv.Item("Timeframe").ToString

                        ' Any text other than "Current" is read from its last two characters. A
                        ' value ending in "15" stores 15, one ending in "05" stores 5, and
                        ' "Current" stores 0.
                        If sTimeframe <> "Current" Then
                            matInputs(i).nTimeframe = CInt(sTimeframe.Substring(sTimeframe.Length - 2, 2))
                        Else
                            matInputs(i).nTimeframe = 0
                        End If

                        matInputs(i).bDynamic = drv.Item("Dynamic")

                        ' Signal text other than Both, Long or Short leaves nSignal unchanged.
                        Select Case CStr(drv.Item("Signal"))
                            Case "Both"
                                matInputs(i).nSignal = enuAISignalType.enuBoth
                            Case "Long"
                                matInputs(i).nSignal = enuAISignalType.enuLong
                            Case "Short"
                                matInputs(i).nSignal = enuAISignalType.enuShort
                        End Select

                        ' Req and FrequencyDomain are read back only for genetic-algorithm
                        ' editors, data filters included. A DBNull cell keeps the stored value.
                        If mnAIType = enuAIType.eGeneticAlgorithm Then
                            ' ---> in the Gene editor you must select at least one required
                            If Not Convert.IsDBNull(drv.Item("Req")) Then
                                matInputs(i).bRequired = drv.Item("Req")
                            End If

                            If Not Convert.IsDBNull(drv.Item("FrequencyDomain")) Then
                                matInputs(i).bFrequencyDomain = drv.Item("FrequencyDomain")
                            End If
                        End If

                        ' System inputs always have nIndexSystemMeas reset to -1 here.
                        If matInputs(i).nType = enuAIMeasurementType.enuSystem Then
                            matInputs(i).nIndexSystemMeas = -1
                        End If

                        ' Only the first matching row is applied to this slot.
                        Exit For

                    End If

                Next

                ' Collection.Add raises an error when two slots share the same nNumber, because
                ' that number is the key.
                colInputs.Add(matInputs(i), CStr(matInputs(i).nNumber))

            Next

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrPosIn)

            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrPosIn, False)

        End Try

    End Sub

    ''' <summary>
    ''' Counts the rows the grid currently shows, not the entries in matInputs.
    ''' </summary>
    Public Function GetNumFDs() As Integer

        Const THIS_PROC As String = "GetNumFDs"
        Dim sErrPosIn As String = String.Empty

        Try
            Return tdbAIEditor.RowCount

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sErrPosIn)

            ' If this handler takes an exception, the function ends without a Return and yields 0,
            ' the Integer default.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrPosIn, False)

        End Try

    End Function

End Class
