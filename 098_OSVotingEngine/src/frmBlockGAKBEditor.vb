' Provides a dialog for inspecting and pruning the genetic-algorithm knowledge bases kept in a Jet
' database, in tables whose names all start with msUniqueID and, for most of them, carry a long or
' short suffix. The constructor copies the genes into the 1-based array matGenes, restores dialog
' settings from an INI section, and fills the statistics grid and plot. Afterwards, events from
' the AI editor, the accuracy control and the option buttons lead back to DisplayStats, which
' recomputes rule counts, per-gene usage and fitness, and the summary rows through GetGeneList and
' InitStats. Adding or deleting genes changes the database schema with SQL in AddGeneToKBs and
' RemoveGeneFromKBs, then reshapes matGenes and re-initializes the editor so that the array and
' the table columns stay aligned. mbShowLong selects which side's tables the queries touch, and
' mbInitialized holds back refreshes while the form is being built or rebuilt.
#If CLOUDENV = 0 Then
Friend Class frmBlockGAKBEditor
    Inherits EldeLin.frmBase

#Region "Private Variables"
    ''' <summary>
    ''' Prefix of every table name used here (_Data, _Rules-L/S, _Grid-L/S, _Info-L/S, _GAGenes); it
    ''' is also passed to CIni together with msPath for the saved dialog settings.
    ''' </summary>
    Private msUniqueID As String
    ''' <summary>
    ''' Path of the Jet database that each connection here opens; its file name without extension
    ''' also names the script project that new measurement and boolean inputs are compiled into.
    ''' </summary>
    Private msPath As String

    ''' <summary>
    ''' Solver whose CountRules and CalculateStats supply every rule count and statistic shown; it
    ''' also receives table backups, replaced inputs and the new gene count after deletions.
    ''' </summary>
    Private moGeneticAlgorithm As OSGeneticAlgorithmSolver.CGeneticAlgorithm
    ''' <summary>
    ''' Backing table of the statistics grid; rows are added through mdvStatistics, the bound view,
    ''' so the grid shows them as they are added.
    ''' </summary>
    Private mdtStatistics As DataTable
    Private mdvStatistics As DataView

    ''' <summary>
    ''' Genes indexed from 1 to UBound; element 0 is never filled from the collection, and every
    ''' loop here starts at 1. The order must match the GeneN columns of the rules tables, through
    ''' GetInputIndex, so each add or delete reshapes this array right after the SQL schema change.
    ''' </summary>
    Private matGenes() As OSUtility.TypeInput
    ''' <summary>
    ''' True when the long-side tables are shown and edited, False for the short side; AddGeneToKBs,
    ''' CountBin and the statistics calls read it to pick tables.
    ''' </summary>
    Private mbShowLong As Boolean
    ''' <summary>
    ''' Stays False until the constructor finishes and while RemoveListOfInputs rebuilds the editor,
    ''' so event handlers raised by setting controls skip DisplayStats.
    ''' </summary>
    Private mbInitialized As Boolean

    Private msVBABaseName As String
    ''' <summary>
    ''' Number of discretization steps. A new grid row gets mnDiscretization - 1 zero columns, and
    ''' measurement and system genes are plotted with mnDiscretization + 1 bins.
    ''' </summary>
    Private mnDiscretization As Integer
    ''' <summary>
    ''' Lowest number of gene columns the current side may keep; RemoveListOfInputs refuses any
    ''' deletion that would go below it.
    ''' </summary>
    Private mnActiveGenes As Integer
    ''' <summary>
    ''' Only handed to the usage/fitness plot.
    ''' </summary>
    Private mbPercentFitness As Boolean
    Private ctlPlotStats1 As New OSUtility.ctlHistogramPlot
    ''' <summary>
    ''' Source of the target-accuracy limits that AccuracyClause turns into the SQL filter used by
    ''' every statistic; its DisplayStats event triggers a refresh.
    ''' </summary>
    Private WithEvents ctlGAAccuracy As New OSVotingEngine.ctlGAAccuracy
    ''' <summary>
    ''' Gene grid whose events (add, delete, disable frequency domain, delete KBs) drive most schema
    ''' edits below; it is re-initialized after every change to matGenes.
    ''' </summary>
    Private WithEvents ctlAIEditor1 As New OSVotingEngine.ctlAIEditor
#End Region

#Region "Constructor"
    ''' <summary>
    ''' The order of steps matters here. matGenes must be filled before InitPlotList and the editor
    ''' use it, saved INI values override the passed bShowLong, and the statistics table is created
    ''' and bound before DisplayStats fills it. mbInitialized is set last, so the CheckedChanged and
    ''' SelectedIndexChanged handlers raised by the assignments in between do not refresh too early.
    ''' </summary>
    Public Sub New(ByVal oGA As OSGeneticAlgorithmSolver.CGeneticAlgorithm, ByVal colGenes As Collection, ByVal sPath As String, ByVal sUniqueID As String, ByVal bShowLong As Boolean, ByVal sVBABaseName As String, ByVal nDiscretization As Integer, ByVal nActiveGenes As Integer, ByVal nCannedSetting As CBlockGASignals.enuCannedAccuracy, ByVal atCannedSettings As OSGeneticAlgorithmSolver.CGeneticAlgorithm.TypeGALookup(), ByVal bPercentFitness As Boolean)
        'Call the base class constructor
        MyBase.New()
        Dim I As Integer
        Dim oINI As OSUtility.CIni
        Dim sSection As String
        Dim fFitness As Single
        Dim fUsage As Single
        InitializeComponent()

        'Copy the genes collection back to array
        ReDim matGenes(colGenes.Count)
        For I = 1 To colGenes.Count
            matGenes(I) = colGenes.Item(I)
        Next I

        InitPlotList()
        moGeneticAlgorithm = oGA
        msPath = sPath
        msUniqueID = sUniqueID
        msVBABaseName = sVBABaseName
        mnDiscretization = nDiscretization
        mnActiveGenes = nActiveGenes
        mbPercentFitness = bPercentFitness

        oINI = New OSUtility.CIni(msPath, msUniqueID)
        sSection = "KBEditor"
        ' The saved ShowLong value wins; bShowLong only serves as the default when the INI file
        ' has no entry.
        mbShowLong = oINI.LoadData(sSection, "ShowLong", bShowLong)
        ctlGAAccuracy.Initialize(nCannedSetting, atCannedSettings, False, oGA, colGenes, Nothing)
        ' The editor gets the array itself, the script project name and a gene-name prefix made of
        ' msVBABaseName followed by Gene.
        ctlAIEditor1.Initialize(matGenes, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", False, OSUtility.enuAIType.eGeneticAlgorithm, False, True, True, mbShowLong, False, False, True, Nothing, Nothing)
        ' The default is True, so without a saved setting the dialog prunes by the genes selected
        ' in the editor rather than by the Usage and Fitness thresholds.
        If oINI.LoadData(sSection, "SelectedGene", True) Then
            optSelectedGene.Checked = True
        Else
            optAllBelow.Checked = True
        End If
        chkUsage.Checked = oINI.LoadData(sSection, "UsageEnabled", False)
        chkFitness.Checked = oINI.LoadData(sSection, "FitnessEnabled", False)
        fFitness = oINI.LoadData(sSection, "FitnessValue", 0)
        ' A stored value of zero or less is shown as an empty box, so a threshold of 0 is not
        ' restored.
        txtFitness.Text = IIf(fFitness > 0, fFitness, "")
        fUsage = oINI.LoadData(sSection, "UsageValue", 0)
        txtUsage.Text = IIf(fUsage > 0, fUsage, "")
        oINI.Dispose()

        ' The CheckedChanged handler raised here does not rebuild the editor yet, because
        ' mbInitialized is still False.
        If mbShowLong Then
            optLongs.Checked = True
        Else
            optShorts.Checked = True
        End If

        ' Runs before the first DisplayStats, so that saved thresholds that no longer validate
        ' fall back to selected-gene pruning before GetGeneList reads them.
        SetGenePruning()
        InitializeDataTable()
        InitGrid()
        BindDataTables()
        DisplayStats()

        mbInitialized = True
    End Sub

    ''' <summary>
    ''' Fills the plot selector: index 0 is usage/fitness, index 1 is iterations, and index I + 1 is
    ''' the bin distribution of gene I. DisplayStats therefore maps a selection back to a gene with
    ''' SelectedIndex - 1. With three genes the list has five entries, and gene 3 sits at index 4.
    ''' </summary>
    Private Sub InitPlotList()
        cmbPlot.Items.Clear()
        cmbPlot.Items.Add(EldeLin.modLocalize.TL("Gene Usage/Fitness"))
        cmbPlot.Items.Add(EldeLin.modLocalize.TL("Iterations"))
        For I As Integer = 1 To matGenes.Length - 1
            cmbPlot.Items.Add(EldeLin.modLocalize.TL("Bin Distribution for Gene " & I))
        Next I
        ' Resetting to the first entry raises SelectedIndexChanged, which only refreshes once
        ' mbInitialized is True.
        cmbPlot.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Specific initialization for this form - grid settings
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitGrid()
        ' These names must match the columns created in InitializeDataTable; locking the columns
        ' keeps the statistics read-only for the user.
        tdbStatistics.Splits(0).DisplayColumns("Statistics").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Current KB's").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Affected Rules").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Remaining Rules").Locked = True
    End Sub

    Private Sub InitializeDataTable()
        mdtStatistics = New DataTable
        mdtStatistics.Columns.Add("Statistics", Type.GetType("System.String"))
        ' The three numeric columns hold the current, affected and remaining figures. Being
        ' Single, they hold both counts and averages, and AddStat rounds the averages before
        ' storing them.
        mdtStatistics.Columns.Add("Current KB's", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Affected Rules", Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Remaining Rules", Type.GetType("System.Single"))
    End Sub

    Private Sub BindDataTables()
        ' InitStats and AddStat add rows through this view, so it must exist before the first
        ' DisplayStats.
        mdvStatistics = New DataView(mdtStatistics)
        tdbStatistics.SetDataBinding(mdvStatistics, "", True)
    End Sub
#End Region

#Region "Form overrides"
    Protected Overrides Sub TranslateForm()
        'frmBase is doing automatic translation for all its labels/commandbuttons/checkboxes/frames controls
        'so only buttons not derived from base would be translated here
        Me.Text = EldeLin.modLocalize.TL("GA Signals Knowledge Base Editor")
        Me.cmdClose.Text = EldeLin.modLocalize.TL("&Close")
        Me.ToolTip1.SetToolTip(Me.cmdClose, EldeLin.modLocalize.TL("Close the KB editor."))
        Me.ToolTip1.SetToolTip(Me.cmbPlot, EldeLin.modLocalize.TL("Choose which plot to display."))
    End Sub

    ''' <summary>
    ''' Each control created in code takes its size from the matching label on the form.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()
        'Place non serializable control on screen
        ctlPlotStats1.SetControlSize(lblctlPlotStats1)
        ctlGAAccuracy.SetControlSize(lblctlGAAccuracy)
        ctlAIEditor1.SetControlSize(lblctlAIEditor)
    End Sub
#End Region

#Region "Form Control Events"


    ''' <summary>
    ''' Validates the input and, only on success, saves the pruning settings and closes.
    ''' SetGenePruning may first switch to selected-gene mode. In that case ValidateControls is
    ''' skipped, and the text boxes are parsed directly so that their numbers are still saved.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Dim sOTErrorStack As String = String.Empty
        Dim oINI As OSUtility.CIni
        Dim sSection As String
        Dim fFitness As Single
        Dim fUsage As Single

        Try
            SetGenePruning()
            Dim bAllBelow As Boolean = optAllBelow.Checked
            ' And does not short-circuit, so ctlGAAccuracy.ValidateInput always runs. OrElse skips
            ' the threshold validation, and its message boxes, in selected-gene mode.
            If ctlGAAccuracy.ValidateInput And (Not bAllBelow OrElse ValidateControls(fUsage, fFitness)) Then
                oINI = New OSUtility.CIni(msPath, msUniqueID)
                sSection = "KBEditor"
                If Not bAllBelow Then
                    If IsNumeric(txtUsage.Text) Then
                        fUsage = CSng(txtUsage.Text)
                    End If
                    If IsNumeric(txtFitness.Text) Then
                        fFitness = CSng(txtFitness.Text)
                    End If
                End If

                'Save in .ini file
                oINI.SaveData(sSection, "SelectedGene", optSelectedGene.Checked)
                oINI.SaveData(sSection, "ShowLong", mbShowLong)
                oINI.SaveData(sSection, "UsageEnabled", chkUsage.Checked)
                oINI.SaveData(sSection, "FitnessEnabled", chkFitness.Checked)
                ' A threshold is written only when its box holds a number, so an emptied box keeps
                ' the previously saved value for the next opening.
                If IsNumeric(txtFitness.Text) Then
                    oINI.SaveData(sSection, "FitnessValue", OSUtility.modDBUtils.NumericToUS(fFitness))
                End If
                If IsNumeric(txtUsage.Text) Then
                    oINI.SaveData(sSection, "UsageValue", OSUtility.modDBUtils.NumericToUS(fUsage))
                End If
                oINI.Dispose()

                ' Reached only when every check passed; otherwise the form stays open after the
                ' message boxes.
                Me.Close()
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTErrorStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' Both option buttons raise this when the side changes. Comparing optLongs.Checked with
    ''' mbShowLong means the rebuild runs only on a call that actually sees a new side.
    ''' </summary>
    Private Sub optShowLongs_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optLongs.CheckedChanged, optShorts.CheckedChanged
        Dim sOTErrorStack As String = String.Empty
        Try
            'Just update the view if there is a change
            If mbShowLong <> optLongs.Checked Then
                mbShowLong = optLongs.Checked
                If mbInitialized Then
                    ' The editor is rebuilt for the other side before DisplayStats, because
                    ' DisplayStats reads the genes back from the editor with GetValues.
                    ctlAIEditor1.Initialize(matGenes, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Gene", False, OSUtility.enuAIType.eGeneticAlgorithm, False, True, True, mbShowLong, False, False, True, Nothing, Nothing)
                    DisplayStats()
                End If
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTErrorStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Redraws the plot for the newly chosen entry; it is skipped during construction and during
    ''' rebuilds.
    ''' </summary>
    Private Sub cmbPlot_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPlot.SelectedIndexChanged
        Dim sOTErrorStack As String = String.Empty
        Try
            If mbInitialized Then
                DisplayStats()
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTErrorStack, True)
        End Try
    End Sub


    ''' <summary>
    ''' Runs on the editor's AddNewInput event and only refreshes the display once the form is
    ''' initialized.
    ''' </summary>
    Private Sub ctlAIEditor1_DisableGene() Handles ctlAIEditor1.AddNewInput
        Dim sOTErrorStack As String = String.Empty
        Try
            If mbInitialized Then
                DisplayStats()
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTErrorStack, True)
        End Try
    End Sub


    ''' <summary>
    ''' Answers the editor's request for the genes to disable in a frequency domain. It takes the
    ''' pruning candidates from GetGeneList under the current accuracy filter, and
    ''' FittestFrequencyDomainGene writes every candidate except the fittest into the ByRef
    ''' anDisableGenes. With no candidates, the array is left as the editor passed it.
    ''' </summary>
    Private Sub ctlAIEditor1_DisableFrequencyDomain(ByRef anDisableGenes() As Integer) Handles ctlAIEditor1.DisableFrequencyDomain
        Dim sOTErrorStack As String = String.Empty
        Dim nOriginalRules As Integer
        Dim anGeneList() As Integer
        Dim bFrequencyDomain As Boolean
        Dim bRequired As Boolean
        Dim sBackupPath As String
        Dim nSurvivor As Integer

        Try
            sBackupPath = AccuracyClause()
            ' The total under the accuracy filter is what GetGeneList divides by when it turns
            ' per-gene counts into usage percentages.
            nOriginalRules = moGeneticAlgorithm.CountRules(matGenes, mbShowLong, Nothing, sBackupPath, 0)
            anGeneList = GetGeneList(nOriginalRules, bFrequencyDomain, bRequired)

            If anGeneList Is Nothing OrElse anGeneList.Count = 0 Then
                Exit Sub
            End If

            ' bRequired from the selection is passed through to CalculateStats; nSurvivor, the
            ' position of the kept gene, is not used afterwards.
            FittestFrequencyDomainGene(anGeneList, bRequired, anDisableGenes, nSurvivor)
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTErrorStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Removes each listed gene from both the long and the short knowledge bases, then from
    ''' matGenes. Walking from the end of the list means that, for an ascending list, removing one
    ''' gene does not shift the positions of the genes still waiting to be removed.
    ''' </summary>
    Private Sub ctlAIEditor1_DeleteInputs(ByVal anDeleteInput() As Integer) Handles ctlAIEditor1.DeleteInputs
        Dim sOTErrorStack As String = String.Empty
        Dim nMaxGenes As Integer
        Dim n As Integer
        Dim nNext As Integer
        Dim I As Integer

        Try
            For nNext = UBound(anDeleteInput) To 0 Step -1

                ' Both sides are edited because the gene leaves the shared array. Both calls must
                ' come before the shift below, since RemoveGeneFromKBs maps the gene to a column
                ' with GetInputIndex on the current matGenes.
                RemoveGeneFromKBs(anDeleteInput(nNext), True)

                RemoveGeneFromKBs(anDeleteInput(nNext), False)

                n = anDeleteInput(nNext)
                nMaxGenes = UBound(matGenes) - 1
                ' Shifts the later genes down one slot, renumbers nNumber to the new position and
                ' lowers nFrequencyDomain by one. Deleting gene 2 of 4 moves gene 3 to slot 2 and
                ' gene 4 to slot 3, then the array shrinks to UBound 3.
                For I = n To nMaxGenes
                    matGenes(I) = matGenes(I + 1)
                    matGenes(I).nNumber = I
                    matGenes(I).nFrequencyDomain = matGenes(I).nFrequencyDomain - 1
                Next I
                ReDim Preserve matGenes(UBound(matGenes) - 1)
            Next nNext

            ' The gene count equals UBound because index 0 is unused.
            moGeneticAlgorithm.Genes = UBound(matGenes)

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTErrorStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the genes chosen in the editor after several checks and a confirmation.
    ''' Frequency-domain selections are refused, and so is any deletion that would leave the current
    ''' side with fewer than mnActiveGenes columns. The schema is edited gene by gene, and the
    ''' editor, plot list and statistics are rebuilt once at the end.
    ''' </summary>
    Private Sub ctlAIEditor1_RemoveListOfInputs() Handles ctlAIEditor1.RemoveListOfInputs
        Dim sOTErrorStack As String = String.Empty
        Dim nMaxGenes As Integer
        Dim I As Integer
        Dim J As Integer
        Dim nTmpIndex As Integer
        Dim sGeneList As String
        Dim sTmp As String
        Dim nTmp As Integer
        Dim anDeleteInput() As Integer
        Dim sBackupPath As String
        Dim nOffset As Integer
        Dim bFD As Boolean, bDC As Boolean

        Try
            sGeneList = Nothing

            'Categorize anDeleteInput by FD and the rest
            sBackupPath = AccuracyClause()
            ' GetGeneList also reports through bFD whether the selection is a frequency domain.
            ' bDC receives its bRequired flag and decides below whether don't-care rules are
            ' deleted first.
            anDeleteInput = GetGeneList(moGeneticAlgorithm.CountRules(matGenes, mbShowLong, Nothing, sBackupPath, 0), bFD, bDC)

            If bFD Then
                MsgBox(EldeLin.modLocalize.TL("Frequency Domains cannot be deleted in the KB Editor. You may use the Disable Gene checkbox to prune a Frequency Domain."), MsgBoxStyle.Exclamation, EldeLin.modLocalize.TL("AI"))
                Exit Sub
            End If
            If Not anDeleteInput Is Nothing Then
                nTmp = anDeleteInput.Length
                If Not anDeleteInput Is Nothing AndAlso nTmp > 0 Then
                    ' GetInputIndex of the last gene gives the gene column count of the current
                    ' side. With 8 columns, 3 selected genes and a minimum of 6, 8 - 3 = 5 is
                    ' below 6, so the deletion is refused.
                    If OSUtility.modMiningUtils.GetInputIndex(matGenes, UBound(matGenes), mbShowLong) - nTmp < mnActiveGenes Then
                        MsgBox(EldeLin.modLocalize.TL("This operation is not valid. " & vbCrLf & "You are trying to delete " & nTmp & " gene" & IIf(nTmp > 1, "s. ", ". ") & vbCrLf & "The minimum number of active genes is " & mnActiveGenes & "!"), MsgBoxStyle.Exclamation, EldeLin.modLocalize.TL("AI"))
                        Exit Sub
                    End If
                    ' Builds the readable list for the prompt; genes 2 and 5 give "2, 5" once the
                    ' trailing separator is cut.
                    For I = 0 To nTmp - 1
                        sGeneList = sGeneList & anDeleteInput(I) & ", "
                    Next I
                    If sGeneList.EndsWith(", ") Then
                        sGeneList = sGeneList.Substring(0, sGeneList.Length - 2)
                    End If
                    sTmp = EldeLin.modLocalize.TL("You are about to remove gene" & IIf(nTmp > 1, "s ", " ") & sGeneList)
                    If bFD Then
                        sTmp &= " from the selected Frequency Domain"
                    End If
                    sTmp &= "." & vbCrLf & "The knowledge bases will be edited and rules may be lost.  " & vbCrLf & "This operation will affect all rules, regardless of your 'Target Accuracy' settings, and is irreversible.  " & vbCrLf & "Do you want to proceed?"
                    ' Critical and Question are combined into one style. Only a Yes answer changes
                    ' anything, and the edit is not limited by the accuracy filter.
                    If MsgBox(sTmp, MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, EldeLin.modLocalize.TL("AI")) = MsgBoxResult.Yes Then
                        If bDC Then
                            DeleteDontCareRules(anDeleteInput(nTmpIndex), mbShowLong)
                        End If
                        For I = 0 To nTmp - 1
                            nMaxGenes = UBound(matGenes)
                            If nMaxGenes > 0 Then
                                ' nOffset counts the genes already removed from the array in this
                                ' loop, so later numbers are shifted back. For an ascending
                                ' selection of 3 and 5, gene 5 is handled at position 4.
                                nTmpIndex = anDeleteInput(I) - nOffset
                                'nTmpIndex is the index of the gene that we are about to delete

                                'UPDATE KNOWLEDGE BASES
                                RemoveGeneFromKBs(nTmpIndex, mbShowLong)

                                ' A gene used by both sides is not removed from the array. Only
                                ' this side's column goes, the gene becomes limited to the other
                                ' side, and the new signal is written to the _GAGenes table.
                                ' nOffset stays unchanged because the array did not shrink.
                                If matGenes(nTmpIndex).nSignal = OSUtility.enuAISignalType.enuBoth Then
                                    matGenes(nTmpIndex).nSignal = IIf(mbShowLong, OSUtility.enuAISignalType.enuShort, OSUtility.enuAISignalType.enuLong)
                                    EditGeneSignal(nTmpIndex, matGenes(nTmpIndex).nSignal)
                                Else
                                    'Move rest of the genes up one spot in the list
                                    For J = nTmpIndex To nMaxGenes - 1
                                        matGenes(J) = matGenes(J + 1)
                                        matGenes(J).nNumber = J
                                        matGenes(J).nFrequencyDomain = matGenes(J).nFrequencyDomain - 1
                                    Next J
                                    'Lose the last gene
                                    ReDim Preserve matGenes(nMaxGenes - 1)
                                    nOffset = nOffset + 1
                                End If

                            End If
                        Next I
                        ' Cleared while the editor is rebuilt, so events raised meanwhile skip
                        ' DisplayStats; the refresh is done directly below instead.
                        mbInitialized = False
                        ctlAIEditor1.Initialize(matGenes, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName, False, OSUtility.enuAIType.eGeneticAlgorithm, False, True, True, mbShowLong, False, False, True, Nothing, Nothing)
                        ' The plot list is rebuilt because its per-gene entries depend on the gene
                        ' count.
                        InitPlotList()
                        DisplayStats()
                        mbInitialized = True
                    End If
                Else
                    MsgBox(EldeLin.modLocalize.TL("No gene to delete!"), MsgBoxStyle.Exclamation, EldeLin.modLocalize.TL("AI"))
                End If
            End If

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sOTErrorStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches to the add routine for the chosen input type; other types fall through without a
    ''' change. InitPlotList then lists a bin plot for any new gene and resets the selection to the
    ''' usage plot.
    ''' </summary>
    Private Sub ctlAIEditor1_AddGeneToKBs(ByVal nType As OSUtility.enuAIMeasurementType) Handles ctlAIEditor1.AddGeneToKBs
        Dim sOTErrorStack As String = String.Empty
        Try
            Select Case nType
                Case OSUtility.enuAIMeasurementType.enuMeasurement
                    AddMeasurement()
                Case OSUtility.enuAIMeasurementType.enuBoolean
                    AddBoolean()
                Case OSUtility.enuAIMeasurementType.enuSystem
                    AddSystem()
            End Select
            InitPlotList()
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTErrorStack, True)
        End Try
    End Sub

    Private Sub ctlAIEditor1_DeleteKBs(ByVal bDeleteSamples As Boolean, ByVal bDeleteRules As Boolean) Handles ctlAIEditor1.DeleteKBs
        Dim sOTErrorStack As String = String.Empty
        Try
            'Note - knowledge bases have already been deleted by ctlAIEditor itself, just need to handle Samples here
            If bDeleteSamples Then
                moGeneticAlgorithm.DeleteSamples()
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTErrorStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps each new input in a CInputTracking and hands them all to ReplaceInputs. The tables are
    ''' backed up first only when no backup exists yet, so an existing backup is not replaced here.
    ''' </summary>
    Private Sub ctlAIEditor1_AddInput(ByVal anInputs() As OSUtility.TypeInput) Handles ctlAIEditor1.AddInput
        'Insert new input into existing Trace
        Dim sOTErrorStack As String = String.Empty
        Dim oINStruct As OSGeneticAlgorithmSolver.CInputTracking
        Dim aoInputs As New SortedList(Of String, OSGeneticAlgorithmSolver.CInputTracking)
        Dim I As Integer
        Dim dtDeletedFrom As Date

        Try
            dtDeletedFrom = #1/1/1970#
            EldeLin.modMain.goMouse.Busy()

            'Insert kill date for old records so that they are no longer used, 
            'instead of inserting new records. This will enable forward walk 
            'tests to analyze the added gene(s)
            If moGeneticAlgorithm.BackupTableExists = False Then
                moGeneticAlgorithm.BackupTables(True, True, True)
            End If
            For I = 0 To anInputs.Length - 1
                oINStruct = New OSGeneticAlgorithmSolver.CInputTracking(anInputs(I))
                ' Zero-padded keys keep the SortedList in insertion order: "000002" sorts before
                ' "000010", whereas plain numbers as strings would sort "10" before "2".
                aoInputs.Add(Format(I, "000000"), oINStruct)
            Next I
            moGeneticAlgorithm.ReplaceInputs(aoInputs, Nothing, -1, -1, 0, New SortedList(Of Integer, Integer), New SortedList(Of Integer, Integer), dtDeletedFrom)

            EldeLin.modMain.goMouse.Done()
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTErrorStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the editor read the current canned accuracy settings straight from the accuracy
    ''' control.
    ''' </summary>
    Private Sub ctlAIEditor1_GetCannedSettings(ByRef atCannedSettings As OSGeneticAlgorithmSolver.CGeneticAlgorithm.TypeGALookup) Handles ctlAIEditor1.GetCannedSettings
        Dim sOTErrorStack As String = String.Empty
        Try
            ctlGAAccuracy.GetFilterValues(atCannedSettings, False)
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTErrorStack, True)
        End Try
    End Sub
#End Region

#Region "Add Input"

    ''' <summary>
    ''' Asks for a measurement formula and checks it by saving and compiling it as a float function
    ''' script. On success, a GeneN column is added to both sides' knowledge bases before the gene
    ''' is appended to matGenes.
    ''' </summary>
    Private Sub AddMeasurement()
        Dim nIndex As Integer
        Dim tNewInput As OSUtility.TypeInput
        Dim sCompile As String
        Dim frmF As New OSVBA.frmFormulaBuilder
        Dim sAIScript As String
        Dim sScriptName As String
        Dim sVBAErrors As String

        sAIScript = IO.Path.GetFileNameWithoutExtension(msPath)
        ' nIndex is the current last gene, so the new gene becomes nIndex + 1; with 6 genes the
        ' dialog title and the script name end in 7.
        nIndex = UBound(matGenes)
        sScriptName = msVBABaseName & (nIndex + 1)
        frmF.Initialize(EldeLin.modLocalize.TL("Add Measurement Input " & nIndex + 1))
        frmF.ShowSaveToLibraryButton = False
        ' Nothing is added when the dialog is cancelled. Line breaks in the formula become spaces
        ' so that it fits after "Return " in a one-line script.
        If frmF.ShowDialog = Windows.Forms.DialogResult.OK Then
            'Add Measurement input
            tNewInput.sFormula = frmF.FormulaText.Replace(vbCrLf, " ")
            tNewInput.sSymbol = frmF.Symbol
            frmF.Dispose()

            'compile to validate and check for errors
            OSVBA.CIDE.SaveScript(EldeLin.enumVBAScriptType.enuFloatFunc, sAIScript, sScriptName, "Return " & tNewInput.sFormula, True)
            OSVBA.CIDE.GetInstance.Compile(EldeLin.enuVBACompileProject.enuCompileStrategies, sAIScript, vbFalse, vbFalse, vbFalse, True, Nothing, sVBAErrors)

            ' Any non-blank error text counts as failure: the failed scripts are removed, the
            ' messages are shown, and no gene is added.
            If Not sVBAErrors Is Nothing AndAlso sVBAErrors.Trim.Length > 0 Then
                Dim oErrArr As OSVBA.CIDE.VBAErrorMsg() = OSVBA.CIDE.GetFailedFileVBAErrorMsg(sVBAErrors)
                OSVBA.CIDE.DeleteFailedScripts(oErrArr, EldeLin.enumVBAScriptType.enuFloatFunc, sAIScript)
                sCompile = OSVBA.CIDE.ConvertErrorMsgIntoString(oErrArr, False, True, "AI block")
                MsgBox(EldeLin.modLocalize.TL("This measurement input has compiling errors: %1", New String() {vbCrLf & sCompile & vbCrLf}), MsgBoxStyle.Exclamation, EldeLin.modLocalize.TL("Compile error"))
            Else
                tNewInput.nTolerance = -1
                tNewInput.nType = OSUtility.enuAIMeasurementType.enuMeasurement
                ' The column index is worked out for each side separately, with GetInputIndex on
                ' the array as it is before the new gene, plus one. AddGeneToKBs reads mbShowLong
                ' to pick its tables, so the flag is flipped for the second call and flipped back
                ' afterwards.
                AddGeneToKBs(OSUtility.modMiningUtils.GetInputIndex(matGenes, nIndex, mbShowLong) + 1, OSUtility.enuAIMeasurementType.enuMeasurement)
                mbShowLong = Not mbShowLong
                AddGeneToKBs(OSUtility.modMiningUtils.GetInputIndex(matGenes, nIndex, mbShowLong) + 1, OSUtility.enuAIMeasurementType.enuMeasurement)
                mbShowLong = Not mbShowLong
                ' The new gene takes part in both sides, matching the two columns just added.
                tNewInput.nSignal = OSUtility.enuAISignalType.enuBoth
                ReDim Preserve matGenes(nIndex + 1)
                tNewInput.nNumber = nIndex + 1
                matGenes(nIndex + 1) = tNewInput
                ' The editor must hold the grown array before DisplayStats, which reads the genes
                ' back from it.
                ctlAIEditor1.Initialize(matGenes, sAIScript, msVBABaseName, False, OSUtility.enuAIType.eGeneticAlgorithm, False, True, True, mbShowLong, False, False, True, Nothing, Nothing)
                DisplayStats()
            End If

            ' Runs whether or not the compile succeeded, since the script only served to check the
            ' formula.
            OSVBA.CIDE.DeleteScript(sScriptName, EldeLin.enumVBAScriptType.enuFloatFunc, sAIScript)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as AddMeasurement, but the formula is compiled as a boolean function script and
    ''' the gene gets the boolean type, which DisplayStats plots with three bins.
    ''' </summary>
    Private Sub AddBoolean()
        Dim nIndex As Integer
        Dim tNewInput As OSUtility.TypeInput
        Dim sCompile As String
        Dim frmF As New OSVBA.frmFormulaBuilder
        Dim sAIScript As String
        Dim sScriptName As String
        Dim sVBAErrors As String

        sAIScript = IO.Path.GetFileNameWithoutExtension(msPath)
        nIndex = UBound(matGenes)
        sScriptName = msVBABaseName & (nIndex + 1)
        frmF.Initialize(EldeLin.modLocalize.TL("Add Boolean Input " & nIndex + 1))
        frmF.ShowSaveToLibraryButton = False
        If frmF.ShowDialog = Windows.Forms.DialogResult.OK Then
            'Add Boolean input
            tNewInput.sFormula = frmF.FormulaText.Replace(vbCrLf, " ")
            tNewInput.sSymbol = frmF.Symbol
            frmF.Dispose()

            'compile to validate and check for errors
            OSVBA.CIDE.SaveScript(EldeLin.enumVBAScriptType.enuBoolFunc, sAIScript, sScriptName, "Return " & tNewInput.sFormula, True)
            ' Compiling the whole project puts errors from this script into sVBAErrors; a blank
            ' result lets the gene be added.
            OSVBA.CIDE.GetInstance.Compile(EldeLin.enuVBACompileProject.enuCompileStrategies, sAIScript, vbFalse, vbFalse, vbFalse, True, Nothing, sVBAErrors)

            If Not sVBAErrors Is Nothing AndAlso sVBAErrors.Trim.Length > 0 Then
                Dim oErrArr As OSVBA.CIDE.VBAErrorMsg() = OSVBA.CIDE.GetFailedFileVBAErrorMsg(sVBAErrors)
                OSVBA.CIDE.DeleteFailedScripts(oErrArr, EldeLin.enumVBAScriptType.enuBoolFunc, sAIScript)
                sCompile = OSVBA.CIDE.ConvertErrorMsgIntoString(oErrArr, False, True, "AI block")
                MsgBox(EldeLin.modLocalize.TL("This boolean input has compiling errors: %1", New String() {vbCrLf & sCompile & vbCrLf}), MsgBoxStyle.Exclamation, EldeLin.modLocalize.TL("Compile error"))
            Else
                tNewInput.nTolerance = -1
                tNewInput.nType = OSUtility.enuAIMeasurementType.enuBoolean
                ' As in AddMeasurement, each side gets its own column index, with mbShowLong
                ' flipped around the second call.
                AddGeneToKBs(OSUtility.modMiningUtils.GetInputIndex(matGenes, nIndex, mbShowLong) + 1, OSUtility.enuAIMeasurementType.enuBoolean)
                mbShowLong = Not mbShowLong
                AddGeneToKBs(OSUtility.modMiningUtils.GetInputIndex(matGenes, nIndex, mbShowLong) + 1, OSUtility.enuAIMeasurementType.enuBoolean)
                mbShowLong = Not mbShowLong
                tNewInput.nSignal = OSUtility.enuAISignalType.enuBoth
                ReDim Preserve matGenes(nIndex + 1)
                tNewInput.nNumber = nIndex + 1
                matGenes(nIndex + 1) = tNewInput
                ctlAIEditor1.Initialize(matGenes, sAIScript, msVBABaseName, False, OSUtility.enuAIType.eGeneticAlgorithm, False, True, True, mbShowLong, False, False, True, Nothing, Nothing)
                DisplayStats()
            End If

            ' The check script is removed whatever the compile result.
            OSVBA.CIDE.DeleteScript(sScriptName, EldeLin.enumVBAScriptType.enuBoolFunc, sAIScript)
        End If
    End Sub

    ''' <summary>
    ''' Adds a system input chosen in frmAISystemSelection. Unlike the formula inputs, no compile
    ''' check is made. The KB columns and the array entry are added just as for the other input
    ''' types, with the tolerance taken from the dialog.
    ''' </summary>
    Private Sub AddSystem()
        Dim tNewInput As OSUtility.TypeInput
        Dim frmS As New frmAISystemSelection
        'Get System parameters
        frmS.Initialize(False)
        If frmS.ShowDialog = Windows.Forms.DialogResult.OK Then
            'add system input
            Dim I As Integer
            Dim nIndex As Integer
            Dim sTmp As String
            Dim oSystems() As EldeLin.CSystemBase

            'Add System input
            frmS.GetValues(tNewInput.sFormula, oSystems, tNewInput.nTolerance, tNewInput.sSymbol)
            ' Only element 0 of the returned systems array is kept.
            tNewInput.oSystem = oSystems(0)
            frmS.Dispose()

            tNewInput.nType = OSUtility.enuAIMeasurementType.enuSystem

            'Update fields
            nIndex = UBound(matGenes)

            'build output
            sTmp = tNewInput.sFormula
            If Not tNewInput.oSystem Is Nothing Then
                With tNewInput.oSystem
                    If .NumParameters > 0 Then
                        sTmp &= "("
                        For I = 0 To .NumParameters - 1
                            sTmp &= .ParameterValue(I) & ", "
                        Next I
                        sTmp = sTmp.Substring(0, sTmp.Length - 2)
                        sTmp &= ")"
                    End If
                End With
            End If
            If tNewInput.nTolerance > 0 Then
                'we want [#] even if tolerance is 0, but if it is -1 don't show it at all
                sTmp &= "[" & tNewInput.nTolerance & "]"
            End If

            'Update KB's
            AddGeneToKBs(OSUtility.modMiningUtils.GetInputIndex(matGenes, nIndex, mbShowLong) + 1, OSUtility.enuAIMeasurementType.enuSystem)
            ' Flipping mbShowLong lets the second AddGeneToKBs reach the other side's tables; the
            ' second flip restores the side shown.
            mbShowLong = Not mbShowLong
            AddGeneToKBs(OSUtility.modMiningUtils.GetInputIndex(matGenes, nIndex, mbShowLong) + 1, OSUtility.enuAIMeasurementType.enuSystem)
            mbShowLong = Not mbShowLong
            tNewInput.nSignal = OSUtility.enuAISignalType.enuBoth

            'Update Genes
            ReDim Preserve matGenes(nIndex + 1)
            ' The array grows only after the schema change, because the GetInputIndex calls above
            ' use the old last gene.
            tNewInput.nNumber = nIndex + 1
            matGenes(nIndex + 1) = tNewInput
            ctlAIEditor1.Initialize(matGenes, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName, False, OSUtility.enuAIType.eGeneticAlgorithm, False, True, True, mbShowLong, False, False, True, Nothing, Nothing)
            DisplayStats()
        End If
    End Sub

#End Region

#Region "Gene Stats"

    ''' <summary>
    ''' Recomputes everything with the current filter and thresholds on request.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdUpdate.Click
        Dim sOTErrorStack As String = String.Empty
        Try
            DisplayStats()
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTErrorStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the accuracy control signals a change, so every figure is recomputed under the new
    ''' filter.
    ''' </summary>
    Private Sub ctlGAAccuracy_DisplayRuleInfo() Handles ctlGAAccuracy.DisplayStats
        Dim sOTErrorStack As String = String.Empty
        Try

            If mbInitialized Then
                DisplayStats()
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTErrorStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the statistics grid with a row for the rule count and, when there are rules, one row
    ''' per statistic. The Current column describes the knowledge bases under the accuracy filter.
    ''' With a pruning list, Affected and Remaining come from two extra CalculateStats calls that
    ''' differ only in their last flag, False for affected and True for remaining.
    ''' </summary>
    Private Sub InitStats(ByVal anGeneList As Integer(), ByVal bFrequencyDomain As Boolean, ByVal bRequired As Boolean)
        Dim sFilterClause As String
        Dim nCurrentRules As Integer
        Dim nAffectedRules As Integer
        Dim nRemainingRules As Integer
        Dim fAvgCur, fAvgDel, fAvgRem As Single
        Dim fFitnessCur, fFitnessDel, fFitnessRem As Single
        Dim fStdDevCur, fStdDevDel, fStdDevRem As Single
        Dim fAvgPPTCur, fAvgHRCur, fAvgAPRCur, fAvgSTNCur, fAvgSVERCur, fAvgPVECur, fAvgBITCur, fAvgUQCur As Single
        Dim fAvgPPTDel, fAvgHRDel, fAvgAPRDel, fAvgSTNDel, fAvgSVERDel, fAvgPVEDel, fAvgBITDel, fAvgUQDel As Single
        Dim fAvgPPTRem, fAvgHRRem, fAvgAPRRem, fAvgSTNRem, fAvgSVERRem, fAvgPVERem, fAvgBITRem, fAvgUQRem As Single
        Dim anFDGenes() As Integer
        Dim nFDSurvivor As Integer

        Dim bAffected As Boolean

        Dim oReturn As System.Data.DataRowView
        oReturn = Nothing

        'Get the current stats. This should be most current, but just in case Gene List has changed from the backup table.
        sFilterClause = AccuracyClause()
        ' Each average and the fitness are read from the arguments after the call, so they come
        ' back through ByRef parameters; the returned value is the rule count.
        nCurrentRules = moGeneticAlgorithm.CalculateStats(matGenes, mbShowLong, Nothing, sFilterClause, 0, True, _
                                                            fAvgCur, fFitnessCur, fStdDevCur, fAvgPPTCur, fAvgHRCur, fAvgAPRCur, _
                                                            fAvgSTNCur, fAvgSVERCur, fAvgPVECur, fAvgBITCur, fAvgUQCur)

        'If we're pruning, get the stats for the associated gene list, if they exist.
        If Not anGeneList Is Nothing Then
            ' For a frequency domain, anFDGenes starts as Nothing and comes back as the domain
            ' minus its fittest gene. nFDSurvivor indexes that gene in anGeneList and is passed as
            ' the survivor.
            If bFrequencyDomain Then
                'find the fittest frequency domain gene and get stats
                FittestFrequencyDomainGene(anGeneList, bRequired, anFDGenes, nFDSurvivor)
                nRemainingRules = moGeneticAlgorithm.CalculateStats(matGenes, mbShowLong, Nothing, sFilterClause, anFDGenes, bRequired, anGeneList(nFDSurvivor), True, fAvgRem, fFitnessRem, fStdDevRem, fAvgPPTRem, fAvgHRRem, fAvgAPRRem, fAvgSTNRem, fAvgSVERRem, fAvgPVERem, fAvgBITRem, fAvgUQRem)
                nAffectedRules = moGeneticAlgorithm.CalculateStats(matGenes, mbShowLong, Nothing, sFilterClause, anFDGenes, bRequired, anGeneList(nFDSurvivor), False, fAvgDel, fFitnessDel, fStdDevDel, fAvgPPTDel, fAvgHRDel, fAvgAPRDel, fAvgSTNDel, fAvgSVERDel, fAvgPVEDel, fAvgBITDel, fAvgUQDel)
            Else
                nRemainingRules = moGeneticAlgorithm.CalculateStats(matGenes, mbShowLong, Nothing, sFilterClause, anGeneList, False, 0, True, fAvgRem, fFitnessRem, fStdDevRem, fAvgPPTRem, fAvgHRRem, fAvgAPRRem, fAvgSTNRem, fAvgSVERRem, fAvgPVERem, fAvgBITRem, fAvgUQRem)
                nAffectedRules = moGeneticAlgorithm.CalculateStats(matGenes, mbShowLong, Nothing, sFilterClause, anGeneList, False, 0, False, fAvgDel, fFitnessDel, fStdDevDel, fAvgPPTDel, fAvgHRDel, fAvgAPRDel, fAvgSTNDel, fAvgSVERDel, fAvgPVEDel, fAvgBITDel, fAvgUQDel)
            End If
        End If

        ' Old rows are cleared before new ones are added through the view.
        mdtStatistics.Clear()
        bAffected = Not anGeneList Is Nothing

        oReturn = mdvStatistics.AddNew
        oReturn("Statistics") = "Number of Rules"
        oReturn("Current KB's") = nCurrentRules
        ' Without a pruning list, the Affected and Remaining cells stay empty on every row.
        If bAffected Then
            oReturn("Affected Rules") = nAffectedRules
            oReturn("Remaining Rules") = nRemainingRules
        End If
        oReturn.EndEdit()

        ' With no current rules, only the count row is shown. The fourth argument of AddStat is
        ' the rounding precision, five decimals for fitness, deviation, signal-to-noise and
        ' signal-vs-risk, and two for the rest.
        If nCurrentRules > 0 Then
            'Fitness
            AddStat(fFitnessCur, fFitnessDel, fFitnessRem, 5, bAffected, nRemainingRules, nCurrentRules, "Average Fitness (%)")

            'Hits
            AddStat(fAvgCur, fAvgDel, fAvgRem, 2, bAffected, nRemainingRules, nCurrentRules, "Average Hits")

            'Standard Deviation
            AddStat(fStdDevCur, fStdDevDel, fStdDevRem, 5, bAffected, nRemainingRules, nCurrentRules, "Average Standard Deviation (%)")

            'PPT
            AddStat(fAvgPPTCur, fAvgPPTDel, fAvgPPTRem, 2, bAffected, nRemainingRules, nCurrentRules, "Average Profit Per Trade (%)")

            'APR
            AddStat(fAvgAPRCur, fAvgAPRDel, fAvgAPRRem, 2, bAffected, nRemainingRules, nCurrentRules, "Average APR (%)")

            'Hit Rate
            AddStat(fAvgHRCur, fAvgHRDel, fAvgHRRem, 2, bAffected, nRemainingRules, nCurrentRules, "Average Hit Rate (%)")

            'Signal to Noise
            AddStat(fAvgSTNCur, fAvgSTNDel, fAvgSTNRem, 5, bAffected, nRemainingRules, nCurrentRules, "Average Signal To Noise Ratio")

            'PVE
            AddStat(fAvgPVECur, fAvgPVEDel, fAvgPVERem, 2, bAffected, nRemainingRules, nCurrentRules, "Average Profit vs. Excursion")

            'SV/ER
            AddStat(fAvgSVERCur, fAvgSVERDel, fAvgSVERRem, 5, bAffected, nRemainingRules, nCurrentRules, "Average Signal vs. Wilders Risk")

            'Bars In Trade
            AddStat(fAvgBITCur, fAvgBITDel, fAvgBITRem, 2, bAffected, nRemainingRules, nCurrentRules, "Average Bars In Trade")

            'Uniqueness
            AddStat(fAvgUQCur, fAvgUQDel, fAvgUQRem, 2, bAffected, nRemainingRules, nCurrentRules, "Average Uniqueness")
        End If
    End Sub

    ''' <summary>
    ''' Reads the canned accuracy limits from the accuracy control and turns them into an SQL
    ''' condition, using a fresh CGeneticAlgorithm and always as a PPT lookup. Every count and
    ''' statistic here is filtered by it. It is rebuilt on each call, so a change in the accuracy
    ''' control takes effect at the next refresh.
    ''' </summary>
    Private Function AccuracyClause() As String
        Dim tCannedLookup As OSGeneticAlgorithmSolver.CGeneticAlgorithm.TypeGALookup
        ctlGAAccuracy.GetFilterValues(tCannedLookup, False)

        Return New OSGeneticAlgorithmSolver.CGeneticAlgorithm().GetSQLFilter(tCannedLookup, Nothing, False, OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuGALookupType.enuPPT)
    End Function

    ''' <param name="anFDGenes">If called with Nothing, anFDGenes will be returned containing the top-scoring gene set. Otherwise, it should be passed in with the same value as when it was returned.</param>
    Private Sub FittestFrequencyDomainGene(ByVal anGeneList As Integer(), ByVal bRequired As Boolean, ByRef anFDGenes As Integer(), ByRef nFDSurvivor As Integer)
        Dim afResults(anGeneList.Count - 1) As Single
        Dim n, I As Integer
        Dim fAvgCur, fAvgUQ As Single
        Dim fCurUsage As Single
        Dim fStdDevCur, fAvgPPTCur, fAvgAPRCur, fAvgHRCur As Single
        Dim fAvgSTNCur, fAvgPVECur, fAvgSVERCur, fAvgBITCur As Single
        nFDSurvivor = 0

        For I = 0 To anGeneList.Count - 1
            ' Sized to one less than the domain; a single-gene domain gives an empty array.
            ReDim anFDGenes(anGeneList.Count - 2)

            'Construct a frequency domain list with 1 gene removed.
            n = 0
            For J As Integer = 0 To anGeneList.Count - 1
                If J <> I Then
                    anFDGenes(n) = anGeneList(J)
                    n += 1
                End If
            Next J

            'Get the stats for the frequency domain list.
            moGeneticAlgorithm.CalculateStats(matGenes, mbShowLong, Nothing, AccuracyClause(), anFDGenes, bRequired, anGeneList(I), True, fAvgCur, fCurUsage, fStdDevCur, fAvgPPTCur, fAvgAPRCur, fAvgHRCur, fAvgSTNCur, fAvgPVECur, fAvgSVERCur, fAvgBITCur, fAvgUQ)
            afResults(I) = fCurUsage
            ' At I = 0 the value is compared with itself, so the first gene is always the starting
            ' survivor.
            If fCurUsage >= afResults(nFDSurvivor) Then
                'the current one is better
                nFDSurvivor = I
            End If
        Next I

        'Construct a frequency domain list with the least fit gene removed.
        n = 0
        ' Reuses the array sized in the loop, which already has room for all genes but one.
        For J As Integer = 0 To anGeneList.Count - 1
            If J <> nFDSurvivor Then
                anFDGenes(n) = anGeneList(J)
                n += 1
            End If
        Next J
    End Sub


    ''' <summary>
    ''' Add a stat to the table.
    ''' </summary>
    ''' <param name="fAvgCur">Average result for current KB's.</param>
    ''' <param name="fAvgDel">Averaage result for affected KB's.</param>
    ''' <param name="fAvgRem">Average result for remaining KB's.</param>
    ''' <param name="nDecimalPoints">Decimal points to round off to.</param>
    ''' <param name="bAffected">Whether or not rules will be affected by pruning.</param>
    ''' <param name="nRulesRem">Remaining current number of rules.</param>
    ''' <param name="nRulesCur">Original number of rules.</param>
    ''' <param name="sStatName">Value to display for statistic name.</param>
    ''' <remarks></remarks>
    Private Sub AddStat(ByVal fAvgCur As Single, ByVal fAvgDel As Single, ByVal fAvgRem As Single, ByVal nDecimalPoints As Integer, ByVal bAffected As Boolean, ByVal nRulesRem As Integer, ByVal nRulesCur As Integer, ByVal sStatName As String)
        Dim oReturn As System.Data.DataRowView

        oReturn = mdvStatistics.AddNew
        oReturn("Statistics") = sStatName
        ' Values are rounded before storing; 12.345678 becomes 12.34568 with 5 decimals and 12.35
        ' with 2.
        oReturn("Current KB's") = Math.Round(fAvgCur, nDecimalPoints)
        If bAffected Then
            ' Affected is left empty when pruning removes no rules (remaining equals current), and
            ' Remaining is left empty when no rules would remain.
            If nRulesRem <> nRulesCur Then
                oReturn("Affected Rules") = Math.Round(fAvgDel, nDecimalPoints)
            End If
            If nRulesRem > 0 Then
                oReturn("Remaining Rules") = Math.Round(fAvgRem, nDecimalPoints)
            End If
        End If
        oReturn.EndEdit()
    End Sub


    ''' <summary>
    ''' Adds a gene column at position nIndex to the knowledge base of the side chosen by
    ''' mbShowLong, so callers flip mbShowLong to reach the other side. Every existing rule gets -1
    ''' in the new column, the value that DeleteDontCareRules treats as don't care. The side's grid
    ''' table gets a row for the gene, and the shared _Data table is dropped.
    ''' </summary>
    Private Sub AddGeneToKBs(ByVal nIndex As Integer, ByVal nType As Integer)
        Dim oData As OSUtility.CADOConnection
        Dim sSQL As String
        Dim sDataTable As String
        Dim sRulesTable As String
        Dim sGridTable As String
        Dim I As Integer

        oData = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

        sDataTable = msUniqueID & "_Data"
        sRulesTable = msUniqueID & "_Rules-" & IIf(mbShowLong, "L", "S")
        sGridTable = msUniqueID & "_Grid-" & IIf(mbShowLong, "L", "S")
        oData.Open()
        If oData.TableExists(sDataTable) Then
            'Can not add gene to the KB's since Column has been deleted from Data table
            sSQL = "DROP TABLE [" & sDataTable & "]"
            oData.ExecuteNonQuery(sSQL)
        End If
        ' The UniqueGenes index covers all gene columns, and Jet allows at most 10 fields per
        ' index. For nIndex up to 10, the old index is dropped; it is rebuilt over Gene1..GeneN
        ' only while nIndex is below 10, so nIndex 4 gives UniqueGenes (Gene1, Gene2, Gene3,
        ' Gene4).
        If oData.TableExists(sRulesTable) Then
            'Fix the rules table first
            If nIndex < 11 Then
                'Drop Index
                sSQL = "DROP INDEX UniqueGenes ON [" & sRulesTable & "]"
                oData.ExecuteNonQuery(sSQL)
            End If

            ' The column is added first and then filled with -1 by a separate UPDATE, giving every
            ' existing rule the don't-care value for the new gene.
            sSQL = "ALTER TABLE [" & sRulesTable & "] ADD [Gene" & nIndex & "] INT NOT NULL"
            oData.ExecuteNonQuery(sSQL)
            sSQL = "UPDATE [" & sRulesTable & "] SET [Gene" & nIndex & "] = -1"
            oData.ExecuteNonQuery(sSQL)

            If nIndex < 10 Then
                'Add gene to index
                sSQL = "CREATE UNIQUE INDEX UniqueGenes ON [" & sRulesTable & "] ("
                For I = 1 To nIndex
                    sSQL &= "Gene" & I
                    If I < nIndex Then
                        sSQL &= ", "
                    End If
                Next I
                sSQL &= ")"
                oData.ExecuteNonQuery(sSQL)
            End If
        End If

        If oData.TableExists(sGridTable) Then
            'Add gene to the grid table - for ranking use
            sSQL = "INSERT INTO [" & sGridTable & "] VALUES(" & nIndex & ", " & nType
            ' The row holds the column position, the gene type and mnDiscretization - 1 zeros;
            ' with a discretization of 5, the statement ends VALUES(n, t, 0, 0, 0, 0).
            For I = 0 To mnDiscretization - 2
                sSQL &= ", " & 0
            Next I
            sSQL &= ")"
            oData.ExecuteNonQuery(sSQL)
        End If
        oData.Close()
        oData.Dispose()
    End Sub

#End Region

#Region "Remove Input"

    ''' <summary>
    ''' Remove a gene from the Knowledge bases.
    ''' </summary>
    ''' <param name="nIndex">This is not the index of the gene, but rather a general ID number that maps to the gene which should be removed.</param>
    ''' <param name="bLong">Indicates whether or not the KBs are long or short. True = Long, False = Short.</param>
    ''' <remarks>Not calling this function from a KB Editor - it removes from KB's, rules table, condensed rules table, and drops KB (_Data_ table. Called internally from a gene editor to remove genes more directly.</remarks>
    Private Sub RemoveGeneFromKBs(ByVal nIndex As Integer, ByVal bLong As Boolean) Handles ctlAIEditor1.RemoveGeneFromKBs
        ' Also handles the editor's RemoveGeneFromKBs event. Works on the side given by bLong: it
        ' maps gene nIndex to its column with GetInputIndex, deletes the rules that use that gene,
        ' shifts the later columns left and drops the last one, then re-sorts and re-indexes the
        ' rules and grid tables.
        Dim sOTErrorStack As String = String.Empty
        Try
            Dim sSQL As String
            Dim oData As OSUtility.CADOConnection
            Dim sDataTable As String
            Dim sRulesTable As String
            Dim sGridTable As String
            Dim sInfoTable As String
            Dim I As Integer
            Dim nDecimationStartIndex As Integer
            Dim nMaxIndex As Integer
            Dim nDecimationTop As Integer


            ' Built before any table change, so the rule count used for re-sorting is filtered the
            ' same way as the display.
            Dim sAccuracyClause As String = AccuracyClause()

            nMaxIndex = UBound(matGenes)
            oData = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            sDataTable = msUniqueID & "_Data"
            sRulesTable = msUniqueID & IIf(bLong, "_Rules-L", "_Rules-S")
            sGridTable = msUniqueID & IIf(bLong, "_Grid-L", "_Grid-S")
            sInfoTable = msUniqueID & IIf(bLong, "_Info-L", "_Info-S")

            ' It is possible that gene to be removed is disabled in one KB and do not exist in another KB (long vs short).
            ' In both cases the code need to find column number of edited gene number. 
            nDecimationStartIndex = OSUtility.modMiningUtils.GetInputIndex(matGenes, nIndex, bLong)
            ' The column of the last gene on this side, which is the side's column count. Callers
            ' shift matGenes only after this call, so both indices refer to the array before the
            ' removal.
            nDecimationTop = OSUtility.modMiningUtils.GetInputIndex(matGenes, UBound(matGenes), bLong)
            'This value was originally the 9th parameter of ReorderTable() for each call in this file, but never used in the function.
            Dim nLastIndex = 5000


            'Remove symbols where nIndex is used.
            oData.Open()
            If oData.TableExists(sDataTable) Then
                sSQL = "DROP TABLE [" & sDataTable & "]"
                oData.ExecuteNonQuery(sSQL)
            End If

            ' With one gene column or fewer on this side, removing it leaves nothing, so the
            ' rules, grid and info tables are dropped outright and the method returns early.
            If nDecimationTop <= 1 Then
                'only one gene is in Knowledge base - last one is removed
                'So remove rules table and grid table altogethers
                sSQL = "DROP TABLE [" & sRulesTable & "]"
                oData.ExecuteNonQuery(sSQL)

                sSQL = "DROP TABLE [" & sGridTable & "]"
                oData.ExecuteNonQuery(sSQL)

                sSQL = "DROP TABLE [" & sInfoTable & "]"
                oData.ExecuteNonQuery(sSQL)

                oData.Close()
                oData.Dispose()
                Exit Sub
            End If

            'Update rules and grid tables
            If oData.TableExists(sRulesTable) Then
                'Delete rules that are associated with this gene
                sSQL = "DELETE FROM [" & sRulesTable & "] WHERE Gene" & nDecimationStartIndex & " <> " & -1
                oData.ExecuteNonQuery(sSQL)

                'Shift all Genes to the left
                For I = nDecimationStartIndex To nDecimationTop - 1
                    ' Copies each column from its right neighbour. With start 2 and top 5, Gene3
                    ' goes to Gene2, Gene4 to Gene3 and Gene5 to Gene4, then Gene5 is dropped.
                    ' Rules using the removed gene were deleted first, so the overwritten column
                    ' held only -1.
                    sSQL = "UPDATE [" & sRulesTable & "] SET [Gene" & I & "] = [Gene" & I + 1 & "]"
                    oData.ExecuteNonQuery(sSQL)
                Next

                'Drop Index due to change in number of columns, Drop New Last column
                If nDecimationTop < 10 Then
                    ' The index must go before a column it covers can be dropped; it exists below
                    ' 10 columns, matching the limit AddGeneToKBs uses.
                    sSQL = "DROP INDEX UniqueGenes ON [" & sRulesTable & "]"
                    oData.ExecuteNonQuery(sSQL)
                End If
                sSQL = "ALTER TABLE [" & sRulesTable & "] DROP [Gene" & nDecimationTop & "]"
                oData.ExecuteNonQuery(sSQL)

                'Change the sort order
                oData.Close()
                ' The connection is closed first because ReorderTable works from msPath on its
                ' own. It runs once per block of 5000 rules plus one, so 12000 rules give
                ' Floor(2.4) + 1 = 3 calls.
                For I = 1 To System.Math.Floor(moGeneticAlgorithm.CountRules(matGenes, mbShowLong, Nothing, sAccuracyClause, 0) / nLastIndex) + 1
                    modAIUtils.ReorderTable(sRulesTable, I, nLastIndex, msPath, False)
                Next I

                'Re-create index
                oData.Open()
                ' The index is rebuilt over the remaining columns Gene1..Gene(top - 1), at most 9
                ' of them.
                If nDecimationTop < 11 Then
                    sSQL = "CREATE UNIQUE INDEX UniqueGenes ON [" & sRulesTable & "] ("
                    For I = 1 To nDecimationTop - 1
                        sSQL &= "Gene" & I
                        If I < nDecimationTop - 1 Then
                            sSQL &= ", "
                        End If
                    Next I
                    sSQL &= ")"
                    oData.ExecuteNonQuery(sSQL)
                End If

            End If

            If oData.TableExists(sGridTable) Then
                'Drop row that represents nIndex gene in the Grid table - for ranking use
                sSQL = "DELETE FROM [" & sGridTable & "] WHERE ID = " & nDecimationStartIndex
                oData.ExecuteNonQuery(sSQL)
                oData.Close()

                'bubble sort used in Grid table
                modAIUtils.ReorderTable(sGridTable, 0, nLastIndex, msPath, False)
                oData.Open()
            End If

            oData.Close()
            oData.Dispose()

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sOTErrorStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sOTErrorStack, True)
        End Try
    End Sub

#End Region

#Region "Remove Frequency Domain"

    Private Sub RemoveFrequencyDomain(ByVal nIndex As Integer, ByVal bLong As Boolean)

        Dim oData As OSUtility.CADOConnection
        Dim sSQL As String
        Dim sGeneTable As String
        Dim nDecimationStartIndex As Integer
        Dim nGenes As Integer = UBound(matGenes)

        oData = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

        sGeneTable = msUniqueID & "_GAGenes"

        nDecimationStartIndex = nIndex

        oData.Open()
        If oData.TableExists(sGeneTable) Then
            sSQL = "UPDATE [" & sGeneTable & "] SET FrequencyDomain = False WHERE Number = " & nDecimationStartIndex
            oData.ExecuteNonQuery(sSQL)

            sSQL = "UPDATE [" & sGeneTable & "] SET FDFormula = '' WHERE Number = " & nDecimationStartIndex
            oData.ExecuteNonQuery(sSQL)
        End If

        oData.Close()
        oData.Dispose()
    End Sub

#End Region

#Region "Delete Don't Care Rules"
    ''' <summary>
    ''' Deletes the don't-care rules of one gene, those holding -1 in its column, from the side
    ''' given by bLong; the gene number is mapped to its column with GetInputIndex.
    ''' </summary>
    Private Sub DeleteDontCareRules(ByVal nIndex As Integer, ByVal bLong As Boolean)
        Dim oData As OSUtility.CADOConnection
        Dim sSQL As String
        Dim sRulesTable As String
        Dim nDecimationStartIndex As Integer
        Dim nGenes As Integer = UBound(matGenes)

        oData = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)


        sRulesTable = msUniqueID & IIf(bLong, "_Rules-L", "_Rules-S")

        nDecimationStartIndex = OSUtility.modMiningUtils.GetInputIndex(matGenes, nIndex, bLong)

        oData.Open()
        If oData.TableExists(sRulesTable) Then
            'Delete rules that are associated with this "don't care" input
            sSQL = "DELETE FROM [" & sRulesTable & "] WHERE Gene" & nDecimationStartIndex & " = " & -1
            oData.ExecuteNonQuery(sSQL)
        End If

        oData.Close()
        oData.Dispose()
    End Sub
#End Region

    ''' <summary>
    ''' Stores a gene's new signal in the _GAGenes table row whose Number matches, and does nothing
    ''' when the table is missing. RemoveListOfInputs calls it when a two-sided gene loses one side.
    ''' </summary>
    Private Sub EditGeneSignal(ByVal nIndex As Integer, ByVal nSignal As Integer)
        Dim oData As OSUtility.CADOConnection
        Dim sSQL As String
        Dim sGeneTable As String
        Dim nGenes As Integer = UBound(matGenes)

        oData = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)


        sGeneTable = msUniqueID & "_GAGenes"

        oData.Open()
        If oData.TableExists(sGeneTable) Then
            sSQL = "UPDATE [" & sGeneTable & "] SET SIGNAL = " & nSignal & " WHERE Number = " & nIndex
            oData.ExecuteNonQuery(sSQL)
        End If
        oData.Close()
        oData.Dispose()
    End Sub

    ''' <summary>
    ''' Counts the rules of the side shown whose column nGene holds the value nBin, under the
    ''' accuracy filter. Genes disabled for this side must hold -1 in the counted rules, and so must
    ''' column nDeleteGene when it is positive; DisplayStats passes 0 to skip that. Returns 0 when
    ''' the rules table does not exist.
    ''' </summary>
    Private Function CountBin(ByVal nDeleteGene As Integer, ByVal nGene As Integer, ByVal nBin As Integer) As Integer
        'Count bin associated with area under the bell curve
        Dim sSQL As String
        Dim rsStats As dao.Recordset
        Dim db As dao.Database
        Dim oData As OSUtility.CADOConnection
        Dim sAccuracyClause As String
        Dim nPostBinOffset As Integer
        Dim sRulesTable As String

        'Get KB's for grid
        oData = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

        oData.Open()
        sRulesTable = msUniqueID & "_Rules-" & IIf(mbShowLong, "L", "S")
        If Not oData.TableExists(sRulesTable) Then
            'It will happen if no records were returned for KB's during last call to GetGridKBData.
            'That is ok, and it has to be fully checked and cleaned up later if here
            oData.Close()
            Return 0
        End If
        oData.Close()

        db = OSUtility.modUtility.goDBEngine.OpenDatabase(msPath)

        sSQL = "SELECT COUNT(*) AS RecNum FROM [" & msUniqueID & "_Rules-"
        sSQL &= IIf(mbShowLong, "L]", "S]")
        ' For column 4 and bin 2, the query begins SELECT COUNT(*) AS RecNum FROM
        ' [<msUniqueID>_Rules-L] WHERE Gene4 = 2.
        sSQL &= " WHERE Gene" & nGene & " = " & nBin

        sAccuracyClause = AccuracyClause()
        If sAccuracyClause.Length > 0 Then
            sSQL &= " AND " & sAccuracyClause
        End If

        For I As Integer = 1 To UBound(matGenes)
            ' A gene counts as disabled for the long side when bDisabledLong is set and it is not
            ' a short-only gene, and the mirror rule holds for the short side. Its column is then
            ' required to be -1.
            If IIf(mbShowLong, matGenes(I).bDisabledLong AndAlso Not matGenes(I).nSignal = OSUtility.enuAISignalType.enuShort, matGenes(I).bDisabledShort AndAlso Not matGenes(I).nSignal = OSUtility.enuAISignalType.enuLong) Then
                sSQL &= " AND Gene" & OSUtility.modMiningUtils.GetInputIndex(matGenes, I, mbShowLong) & " = -1"
            End If
        Next I

        'One of the genes has been identified as a disabled gene so skip 
        'it and record to gene distribution
        If nDeleteGene > 0 Then
            sSQL &= " AND Gene" & nDeleteGene & " = " & -1
        End If

        ' This count goes through DAO, while the schema edits use CADOConnection; the result is
        ' read from the RecNum alias.
        rsStats = db.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

        nPostBinOffset = rsStats.Fields("RecNum").Value

        rsStats.Close()
        db.Close()
        db = Nothing

        Return nPostBinOffset

    End Function

    ''' <summary>
    ''' Central refresh: reads the genes back from the editor, counts the current rules under the
    ''' accuracy filter, finds the pruning candidates, gathers per-gene figures for the chosen plot,
    ''' fills the grid through InitStats and redraws the plot. When no rules pass the filter, it
    ''' returns before anything is redrawn, so the grid and plot keep their previous contents.
    ''' </summary>
    Private Sub DisplayStats()
        '~~> Peform initializations
        Dim sFilterClause As String
        Dim nCurrentRules As Integer
        Dim anGeneList() As Integer
        Dim nPlotType As Integer
        Dim I As Integer
        Dim nGene As Integer
        Dim afResults() As Single
        Dim afResultsFitness() As Single
        Dim fMaxY As Single
        Dim fMaxFitness As Single
        Dim tInput As OSUtility.TypeInput
        Dim nMaxIterations As Integer
        Dim nNumberOfBins As Integer
        Dim bFrequencyDomain As Boolean
        Dim bRequired As Boolean
        Dim sSQL As String

        'Get the current filter clause and the qualifying genes.
        sFilterClause = AccuracyClause()

        ' Edits made in the editor are pulled into matGenes before anything is counted, so every
        ' later call sees them.
        ctlAIEditor1.GetValues(matGenes)

        nCurrentRules = moGeneticAlgorithm.CountRules(matGenes, mbShowLong, Nothing, sFilterClause, 0)

        If nCurrentRules = 0 Then
            Exit Sub
        End If

        EldeLin.modMain.goMouse.Busy()

        ' In threshold mode this can show ValidateControls messages; in selected-gene mode it
        ' takes the editor's selection.
        anGeneList = GetGeneList(nCurrentRules, bFrequencyDomain, bRequired)

        nPlotType = cmbPlot.SelectedIndex

        ReDim afResults(UBound(matGenes))
        ReDim afResultsFitness(UBound(matGenes))

        'Loop through the genes and get stats on those that are qualified.
        For I = 1 To UBound(matGenes)
            tInput = matGenes(I)

            ' Only genes active on the shown side, meaning both sides or the matching single side,
            ' get figures; the others stay 0 in the plot.
            If tInput.nSignal = OSUtility.enuAISignalType.enuBoth Or _
                    (mbShowLong And tInput.nSignal = OSUtility.enuAISignalType.enuLong) Or _
                    (Not mbShowLong And tInput.nSignal = OSUtility.enuAISignalType.enuShort) Then

                'Set the index of the gene whose histogram should be shown.
                If nPlotType - 1 = I Then
                    ' SelectedIndex I + 1 stands for gene I, so nGene becomes that gene's column
                    ' on this side. It stays 0 when a usage or iteration plot is chosen or when
                    ' the chosen gene is not active here.
                    nGene = OSUtility.modMiningUtils.GetInputIndex(matGenes, nPlotType - 1, mbShowLong)
                End If

                If nCurrentRules > 0 And nPlotType = 0 Then
                    'Results will be in percent.
                    afResults(I) = 100 * (1 - moGeneticAlgorithm.CountRules(matGenes, mbShowLong, Nothing, sFilterClause, I) / nCurrentRules)
                    If afResults(I) > fMaxY Then
                        fMaxY = afResults(I)
                    End If
                    ' Only the fitness output is kept, with zeros filling the other slots; fMaxY
                    ' and fMaxFitness are handed to the plot.
                    moGeneticAlgorithm.CalculateStats(matGenes, mbShowLong, Nothing, sFilterClause, I, False, 0, afResultsFitness(I), 0, 0, 0, 0, 0, 0, 0, 0, 0)
                    If afResultsFitness(I) > fMaxFitness Then
                        fMaxFitness = afResultsFitness(I)
                    End If

                ElseIf nPlotType = 1 Then
                    'Max iterations.
                    afResults(I) = IIf(mbShowLong, tInput.nIterationsLong, tInput.nIterationsShort)
                    ' The iteration plot uses the gene's long or short iteration count and keeps
                    ' the largest for the plot.
                    nMaxIterations = System.Math.Max(afResults(I), nMaxIterations)
                End If
            End If
        Next I

        'Initialize other scoreboard items.
        InitStats(anGeneList, bFrequencyDomain, bRequired)

        ' A bin plot of an active gene. The bin count follows the gene type: three for boolean,
        ' mnDiscretization + 1 for measurement and system genes, and one more than the row count
        ' of the _Symbols or _Groups table for symbol or group genes.
        If nGene > 0 Then
            'Bin info is grid or Discretization info

            Select Case matGenes(nPlotType - 1).nType
                Case OSUtility.enuAIMeasurementType.enuBoolean
                    nNumberOfBins = 3
                Case OSUtility.enuAIMeasurementType.enuMeasurement, OSUtility.enuAIMeasurementType.enuSystem
                    nNumberOfBins = mnDiscretization + 1
                Case OSUtility.enuAIMeasurementType.enuSystem
                    nNumberOfBins = 4
                Case OSUtility.enuAIMeasurementType.enuSymbol, OSUtility.enuAIMeasurementType.enuGroup
                    'Get last row of grid table
                    Dim db As dao.Database
                    Dim rsStats As dao.Recordset

                    db = OSUtility.modUtility.goDBEngine.OpenDatabase(msPath)

                    sSQL = "SELECT COUNT(*) AS RecNum FROM [" & msUniqueID
                    If matGenes(nPlotType - 1).nType = OSUtility.enuAIMeasurementType.enuSymbol Then
                        sSQL &= "_Symbols]"
                    Else
                        'Grouping
                        sSQL &= "_Groups]"
                    End If

                    rsStats = db.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)

                    nNumberOfBins = rsStats.Fields("RecNum").Value + 1

                    rsStats.Close()
                    db.Close()
                    db = Nothing

            End Select
            ReDim afResults(nNumberOfBins)

            If nCurrentRules > 0 Then
                For I = 1 To nNumberOfBins
                    'Results will be in percent.
                    afResults(I) = 100 * CountBin(0, nGene, I - 2) / nCurrentRules

                Next I
            End If

            ctlPlotStats1.Initialize("Bin Distribution (Gene " & (nPlotType - 1) & ")", "Bin", afResults, mbShowLong, True, matGenes(nPlotType - 1).nType, True, 100)

        ElseIf nPlotType = 0 Then
            ' The usage/fitness plot receives both arrays and their maxima.
            ctlPlotStats1.Initialize("Usage", "Fitness", "Gene", afResults, afResultsFitness, mbShowLong, False, 0, False, mbPercentFitness, fMaxY, fMaxFitness, 0, 0, False, False)

        ElseIf nPlotType = 1 Then
            ctlPlotStats1.Initialize("Iterations", "Gene", afResults, mbShowLong, False, 0, False, nMaxIterations)

        Else
            ' A bin entry for a gene not active on this side gets an empty plot.
            ctlPlotStats1.Initialize("Bin Distribution (Gene " & (nPlotType - 1) & ")", "Bin", Nothing, mbShowLong, True, 0, False, 0)
        End If

        ctlPlotStats1.Refresh()

        EldeLin.modMain.goMouse.Done()
        EldeLin.goProcess.ProcessMajor = ""
    End Sub

    ''' <summary>
    ''' Get all genes that are qualified to be pruned and the method of measuring their pruning
    ''' </summary>
    ''' <param name="nTotalRules">The total rules, according to the current filters, prior to any pruning.</param>
    ''' <param name="bFrequencyDomain">Whether or not the gene list is part of a frequency domain. Will be populated by the function.</param>
    ''' <param name="bRequired">Whether or not the frequency domain, if one exists, must include all genes. Will be populated by the function.</param>
    Private Function GetGeneList(ByVal nTotalRules As Integer, ByRef bFrequencyDomain As Boolean, ByRef bRequired As Boolean) As Integer()
        ' Returns Nothing when no gene qualifies, so callers test for Nothing. In threshold mode,
        ' a gene qualifies when its fitness is below the Fitness box and/or its usage, 100 * (1 -
        ' CountRules / nTotalRules), is below the Usage box, depending on which boxes are checked.
        ' bFrequencyDomain is only ever set to True here and bRequired is untouched in threshold
        ' mode, so the callers here pass fresh locals.
        Dim anGeneList() As Integer = Nothing
        Dim nUsage As Single
        Dim nFitness As Single

        Dim I As Integer, J As Integer
        Dim tInput As OSUtility.TypeInput
        Dim fCurFitness As Single
        Dim sCustomWhere As String

        sCustomWhere = AccuracyClause()

        If optSelectedGene.Checked Then
            'Build array based on selected genes
            anGeneList = ctlAIEditor1.GetSelection(bFrequencyDomain, bRequired)

        ElseIf ValidateControls(nUsage, nFitness) Then 'should never fail, but just in case
            'build array based on text boxes
            Dim afResults(UBound(matGenes)) As Single
            Dim afResultsFitness(UBound(matGenes)) As Single

            'Loop through the genes and get stats on those that are qualified.
            For I = 1 To UBound(matGenes)
                tInput = matGenes(I)

                If tInput.nSignal = OSUtility.enuAISignalType.enuBoth Or _
                        (mbShowLong And tInput.nSignal = OSUtility.enuAISignalType.enuLong) Or _
                        (Not mbShowLong And tInput.nSignal = OSUtility.enuAISignalType.enuShort) Then

                    'Figure out what filters to apply
                    If chkUsage.Checked And chkFitness.Checked Then
                        moGeneticAlgorithm.CalculateStats(matGenes, mbShowLong, Nothing, sCustomWhere, I, False, 0, fCurFitness, 0, 0, 0, 0, 0, 0, 0, 0, 0)
                        ' If 40 of 200 rules are counted for the gene, its usage is 80; with a
                        ' Usage threshold of 90 and its fitness under the Fitness threshold, the
                        ' gene is listed. And evaluates both sides, so CountRules runs even when
                        ' the fitness test fails.
                        If fCurFitness < nFitness And CSng(100 * (1 - moGeneticAlgorithm.CountRules(matGenes, mbShowLong, Nothing, sCustomWhere, I) / nTotalRules)) < nUsage Then

                            ' The array grows by one element per hit; J is both the next slot and
                            ' the count.
                            ReDim Preserve anGeneList(J)
                            anGeneList(J) = I
                            J = J + 1
                            ' Any frequency-domain gene in the result flags the whole list as a
                            ' frequency domain. That sends InitStats down its frequency-domain
                            ' branch and makes RemoveListOfInputs refuse the deletion.
                            If tInput.bFrequencyDomain Then
                                'False is specified - meaning fitnest FD survives
                                'first to calculate all FD genes
                                bFrequencyDomain = True
                            End If
                        End If

                    ElseIf chkUsage.Checked Then
                        If CSng(100 * (1 - moGeneticAlgorithm.CountRules(matGenes, mbShowLong, Nothing, sCustomWhere, I) / nTotalRules)) < nUsage Then

                            ReDim Preserve anGeneList(J)
                            anGeneList(J) = I
                            J = J + 1
                            If tInput.bFrequencyDomain Then
                                'False is specified - meaning fitnest FD survives
                                'first to calculate all FD genes
                                bFrequencyDomain = True
                            End If
                        End If

                    ElseIf chkFitness.Checked Then
                        moGeneticAlgorithm.CalculateStats(matGenes, mbShowLong, Nothing, sCustomWhere, I, False, 0, fCurFitness, 0, 0, 0, 0, 0, 0, 0, 0, 0)
                        If fCurFitness < nFitness Then
                            ReDim Preserve anGeneList(J)
                            anGeneList(J) = I
                            J = J + 1
                            If tInput.bFrequencyDomain Then
                                'False is specified - meaning fitnest FD survives
                                'first to calculate all FD genes
                                bFrequencyDomain = True
                            End If
                        End If
                    End If
                End If
            Next I
        End If

        Return anGeneList
    End Function

    ''' <summary>
    ''' Falls back to selected-gene pruning when threshold mode cannot work: no box checked, a
    ''' checked Usage that is not a number from 0 to 100, or a checked Fitness that is not numeric.
    ''' It applies the same checks as ValidateControls but shows no messages.
    ''' </summary>
    Private Sub SetGenePruning()
        If Not optSelectedGene.Checked Then
            If Not chkUsage.Checked And Not chkFitness.Checked Then
                optSelectedGene.Checked = True
            ElseIf chkUsage.Checked AndAlso (Not IsNumeric(txtUsage.Text) OrElse CSng(txtUsage.Text) < 0 OrElse CSng(txtUsage.Text) > 100) Then
                optSelectedGene.Checked = True
            ElseIf chkFitness.Checked AndAlso Not IsNumeric(txtFitness.Text) Then
                optSelectedGene.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks the threshold inputs and returns them by reference; an unchecked box leaves its
    ''' output untouched. With only Usage checked and 35 entered, fUsage becomes 35 and fFitness
    ''' keeps what was passed. Shows a message and returns False at the first failure.
    ''' </summary>
    Private Function ValidateControls(ByRef fUsage As Single, ByRef fFitness As Single) As Boolean
        If Not chkUsage.Checked And Not chkFitness.Checked Then
            MsgBox(EldeLin.modLocalize.TL("You must specify at least one value for 'Fitness' or 'Usage'!"), MsgBoxStyle.Exclamation, EldeLin.modLocalize.TL("GA KB Editor"))
            Return False
        End If
        If chkUsage.Checked Then
            If Not IsNumeric(txtUsage.Text) OrElse CSng(txtUsage.Text) < 0 OrElse CSng(txtUsage.Text) > 100 Then
                MsgBox(EldeLin.modLocalize.TL("The 'Usage' value needs to be a numeric value between 0 and 100!"), MsgBoxStyle.Exclamation, EldeLin.modLocalize.TL("GA KB Editor"))
                Return False
            Else
                fUsage = CSng(txtUsage.Text)
            End If
        End If
        If chkFitness.Checked Then
            If Not IsNumeric(txtFitness.Text) Then
                MsgBox(EldeLin.modLocalize.TL("The 'Fitness' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, EldeLin.modLocalize.TL("GA KB Editor"))
                Return False
            Else
                fFitness = CSng(txtFitness.Text)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Called by the owner to collect the edited genes and accuracy settings; both come from the
    ''' controls rather than from matGenes directly.
    ''' </summary>
    Public Sub GetValues(ByRef colGenes As Collection, ByRef nCannedSetting As CBlockGASignals.enuCannedAccuracy, ByRef atCannedSettings As OSGeneticAlgorithmSolver.CGeneticAlgorithm.TypeGALookup())
        'Sets collection of the genes with the values  based on own array.
        'all values changed will be updated by reference - since we are working with collections and classes
        'here - TypeInput is not class so its updates would not be reflected without using ReDim
        ctlAIEditor1.GetValues(colGenes)
        ctlGAAccuracy.GetValues(nCannedSetting, atCannedSettings)
    End Sub
End Class
#End If
