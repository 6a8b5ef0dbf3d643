' Fills a grid with the other saved strategies that hold trained GA signal results, lets the user
' tick some of them, and feeds the ticked strategies' GA blocks, genes and rules to the embedded
' ctlGAAccuracy control. The control pulls this data by raising GetGAsFromStrategies and
' ComputeGenes, and both handlers walk the same name-sorted view and read its Select column. The
' constructor must build the table, then bind the view, then load strategies, because rows are
' added through the view. mlistGAs caches blocks between calls, and mbImportRules decides whether
' genes are also filtered by market side and by rule usage.
Imports System.Runtime.InteropServices
Imports C1.Win.C1TrueDBGrid
Imports EldeLin
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports EldeLin.modMain
Imports EldeLin.enuTerm
Imports EldeLin.enuStopNames
Imports EldeLin.CMessage
Imports EldeLin.enuCompareToType
Imports EldeLin.enuTimeFrequency
Imports EldeLin.CStrategyBlockBase
Imports OSUtility
Imports OSUtility.modUtilityMain
Imports OSGeneticAlgorithmSolver
Imports OSGeneticAlgorithmSolver.CGeneticAlgorithm
Imports OSUtility.modAITypes
Imports OSUtility.modMiningUtils
Imports OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuGALookupType
Imports OSUtility.modAppUtils

Friend Class frmBlockGAImportRules
    Inherits frmBase

    ''' <summary>
    ''' One row per listed strategy; the view over it is sorted by name, so every handler sees
    ''' strategies in alphabetical order.
    ''' </summary>
    Dim mdtStrategies As DataTable
    Dim mdvStrategies As DataView

    Dim mcolGenes As Collection
    ''' <summary>
    ''' Name of the calling strategy; InitStrategies leaves it out of the list, comparing without
    ''' regard to case.
    ''' </summary>
    Dim msStrategy As String

    ''' <summary>
    ''' GA blocks keyed by strategy name, filled on demand by GetGAsFromStrategies and emptied each
    ''' time InitStrategies runs.
    ''' </summary>
    Dim mlistGAs As SortedList(Of String, CBlockGASignals)

    Private WithEvents ctlGAAccuracy As New ctlGAAccuracy

    Dim mbImportRules As Boolean
    ''' <summary>
    ''' Set in the constructor, but ComputeGenes overwrites it from the control's filter values
    ''' before passing it to LoadRules.
    ''' </summary>
    Dim mtCannedSettings As TypeGALookup
    Dim mbLong As Boolean

    ''' <summary>
    ''' Rebuilds all three ByRef outputs from scratch: listAllGenes holds distinct inputs across the
    ''' ticked strategies, while listRules (chromosomes) and listGenes (gene collections), both
    ''' keyed by strategy name, are filled only when mbImportRules is True.
    ''' </summary>
    Friend Sub ComputeGenes(ByVal bLong As Boolean, ByRef listAllGenes As List(Of TypeInput), ByRef listRules As SortedList(Of String, CChromosome()), ByRef listGenes As SortedList(Of String, Collection)) Handles ctlGAAccuracy.ComputeGenes

        Dim sError As String = String.Empty
        Dim iRow As Integer, iInput As Integer, iRule As Integer, skey As String,
            drv As DataRowView, strict_pos_inputs As Collection, abrst As CChromosome(), iNumInputs As Integer,
            ti As TypeInput, bSignal, bOK As Boolean,
            oBlock As CStrategyBlockBase, oGAs As CBlockGASignals

        Try

            goMouse.Busy()

            'Initialize lists
            listAllGenes = New List(Of TypeInput)
            listRules = New SortedList(Of String, CChromosome())
            listGenes = New SortedList(Of String, Collection)

            'Initialize GA lookup settings
            ctlGAAccuracy.GetFilterValues(mtCannedSettings, False)

            'go thru the selected strategies
            For iRow = 0 To mdvStrategies.Count - 1

                drv = mdvStrategies(iRow)
                ' Reset for each row so that the rules and gene position of the previous strategy
                ' do not carry over.
                abrst = Nothing
                iNumInputs = 0

                If CBool(drv.Item("Select")) Then

                    'get the genes from this strategy
                    skey = CStr(drv.Item("Strategy"))

                    ' Returns the strategy's block through oBlock; strategies that are not trained
                    ' are passed over entirely.
                    If goVote.IsTrainedGAStrategy(skey, mbImportRules, oBlock) Then

                        oGAs = CType(oBlock, CBlockGASignals)

                        strict_pos_inputs = oGAs.GetGenes


                        If mbImportRules Then
                            ' SortedList.Add raises an error if the same strategy name is added
                            ' twice.
                            listGenes.Add(skey, strict_pos_inputs)

                            ' On success abrst holds the strategy's chromosomes, whose Genes
                            ' arrays are indexed by the gene position iNumInputs used below.
                            bOK = oGAs.GetGAObject.LoadRules(strict_pos_inputs, bLong, oGAs.UniqueID,
                                CountInputs(strict_pos_inputs, bLong), Nothing, True, mtCannedSettings, False, CGeneticAlgorithm.enuGALookupType.enuPPT, Nothing, abrst)

                            If bOK Then
                                listRules.Add(skey, abrst)
                            End If

                        End If

                        For iInput = 0 To strict_pos_inputs.Count - 1

                            ' VB Collection items are 1-based, hence the +1.
                            ti = CType(strict_pos_inputs.Item(iInput + 1), TypeInput)

                            ' With rules imported, an input tagged for the other side is skipped
                            ' and does not advance iNumInputs; for example, with bLong True an
                            ' input with nSignal = enuShort is skipped, while an untagged input
                            ' (nSignal 0) is kept.
                            If mbImportRules AndAlso ti.nSignal <> 0 AndAlso Not CBool(IIf(bLong, ti.nSignal = enuAISignalType.enuLong, ti.nSignal = enuAISignalType.enuShort)) Then

                                'skip this one because it's a different side of the market

                            Else

                                ' The position counter below advances even when the input is
                                ' already present, so gene positions stay aligned with this
                                ' strategy's chromosomes.
                                If Not listAllGenes.Contains(ti) Then

                                    ' Untagged inputs are given the side being computed before
                                    ' they are stored.
                                    If mbImportRules AndAlso ti.nSignal = 0 Then
                                        'Fix this for the old generic b/s/f/e rules
                                        ti.nSignal = CType(IIf(bLong, enuAISignalType.enuLong, enuAISignalType.enuShort), enuAISignalType)
                                    End If

                                    'add this one:
                                    If mbImportRules Then
                                        ' An input counts only if some rule uses it: a gene value
                                        ' of -1 means that rule ignores the input. With three
                                        ' rules whose Genes(2) values are -1, -1 and 0, the input
                                        ' at position 2 is added. If LoadRules failed, none of
                                        ' this strategy's inputs are added.
                                        bSignal = False
                                        If bOK Then
                                            If Not IsNothing(abrst) Then
                                                'if any chromosome has a gene for this input, then it's possible it's on:
                                                For iRule = 0 To abrst.Length - 1
                                                    If abrst(iRule).Genes(iNumInputs) <> -1 Then
                                                        bSignal = True
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        End If

                                        If bSignal Then
                                            listAllGenes.Add(ti)
                                        End If
                                    Else
                                        ' Without rule import, every distinct input from the
                                        ' ticked strategies is collected.
                                        listAllGenes.Add(ti)
                                    End If

                                End If

                                iNumInputs += 1
                            End If

                        Next

                    End If

                End If

            Next

            goMouse.Done()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Applies localized captions to the form and its controls.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Text = TL("Import Genes")

        cmdOK.Text = TL("&OK")
        fraStrategies.Text = TL("Strategies")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim sError As String = String.Empty

        Try

            ' Only closes the form; results reach the control through the event handlers, not
            ' through this button.
            Me.Close()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the ticked strategies' GA blocks in view order. It tries the cache first and
    ''' otherwise asks goVote and caches the block. Rows that are not trained are skipped. If no row
    ''' qualifies, the array is left as the caller passed it.
    ''' </summary>
    Private Sub GetGAsFromStrategies(ByRef aoGAs() As CBlockGASignals) Handles ctlGAAccuracy.GetGAsFromStrategies
        Dim sError As String = String.Empty

        Dim iRow As Integer, iCount As Integer, drv As DataRowView,
            sStrategy As String, b As CStrategyBlockBase, oGAs As CBlockGASignals

        Try

            For iRow = 0 To mdvStrategies.Count - 1

                drv = mdvStrategies(iRow)

                If CBool(drv.Item("Select")) Then

                    sStrategy = CStr(drv.Item("Strategy"))
                    oGAs = Nothing

                    If mlistGAs.ContainsKey(sStrategy) Then
                        oGAs = mlistGAs.Item(sStrategy)
                    ElseIf goVote.IsTrainedGAStrategy(sStrategy, mbImportRules, b) Then
                        oGAs = CType(b, CBlockGASignals)
                        mlistGAs.Add(sStrategy, oGAs)
                    Else
                        Continue For
                    End If

                    If Not oGAs Is Nothing Then

                        ' Grows the array by one slot per block found, so its final length equals
                        ' the number of blocks.
                        ReDim Preserve aoGAs(iCount)
                        aoGAs(iCount) = oGAs
                        iCount += 1

                    End If

                End If

            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, True)
        End Try

    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ' Sizes the GA control to the placeholder label laid out in the designer.
        ctlGAAccuracy.SetControlSize(lblctlGAAccuracy)
    End Sub

    ''' <summary>
    ''' Sets the GA control up for gene import: the signals-per-bar frame is shown 4 pixels right of
    ''' the lookup frame, automatic adjustment and desired-signal inputs are hidden, and the
    ''' long/short view follows bLong.
    ''' </summary>
    Public Sub New(ByVal colGenes As Collection, ByVal sStrategy As String, ByVal bImportRules As Boolean, ByVal tCannedSettings As TypeGALookup, ByVal bLong As Boolean)
        InitializeComponent()

        mcolGenes = colGenes
        msStrategy = sStrategy

        ctlGAAccuracy.Initialize(CBlockGASignals.enuCannedAccuracy.enuCustom, Nothing, False, Nothing, colGenes, Nothing)
        ctlGAAccuracy.fraSignalsPerBar.Visible = True
        ctlGAAccuracy.fraSignalsPerBar.Left = ctlGAAccuracy.fraLookup.Right + 4
        ctlGAAccuracy.chkAutomaticAdjustment.Visible = False
        ctlGAAccuracy.lblMetric.Visible = False
        ctlGAAccuracy.lstAutoMetric.Visible = False
        ctlGAAccuracy.lblDesiredSignals.Visible = False
        ctlGAAccuracy.txtDesiredSignals.Visible = False
        ctlGAAccuracy.chkComputeGenes.Visible = True
        ctlGAAccuracy.ImportGenes = True
        ctlGAAccuracy.ShowLong = bLong

        mbImportRules = bImportRules
        mtCannedSettings = tCannedSettings
        mbLong = bLong

        ' Order matters: the view needs the table, and InitStrategies adds rows through the view.
        InitializeDataTable()
        BindDataTables()
        InitStrategies()

    End Sub

    Private Sub InitializeDataTable()
        'initialize the table
        mdtStrategies = New DataTable
        ' Only Select is typed; the other columns hold display text, with dates stored as
        ' formatted strings.
        mdtStrategies.Columns.Add("Select", Type.GetType("System.Boolean"))
        mdtStrategies.Columns.Add("Strategy", Type.GetType("System.String"))
        mdtStrategies.Columns.Add("Fitness", Type.GetType("System.String"))
        mdtStrategies.Columns.Add("Target", Type.GetType("System.String"))
        mdtStrategies.Columns.Add("DataStart", Type.GetType("System.String"))
        mdtStrategies.Columns.Add("DataEnd", Type.GetType("System.String"))
    End Sub

    Private Sub BindDataTables()
        mdvStrategies = New DataView(mdtStrategies)
        mdvStrategies.Sort = "Strategy"

        ' Binds the grid to the sorted view, so the grid shows the same order the handlers
        ' iterate.
        tdbStrategies.SetDataBinding(mdvStrategies, "", True)
        tdbStrategies.MarqueeStyle = MarqueeEnum.NoMarquee
    End Sub

    ''' <summary>
    ''' Opens each other strategy's .ots file as a Jet database, keeps those that have GA rule
    ''' tables, and reads their settings, fitness label and target label from the matching INI
    ''' section.
    ''' </summary>
    Private Sub InitStrategies()

        Dim strats() As TypeStrategyRecord, iNumStrategies As Integer
        Dim sName As String, sIniPath As String
        Dim bOK As Boolean, iUseSuffix As Integer, ds As CADOConnection, sSuffix As String
        Dim oIni As CIni

        Dim ddLastTrained As Date, ddLastSaved As Date, sGAType As String,
            bDynamic As Boolean, tFitnessType As CGeneticAlgorithm.enuFitnessType,
            tradePlans As CBlockTradePlans, tStops As CBlockStops, bExists As Boolean,
            ictTargets As CStopBase, iptTargets As CStopBase, sTarget As String

        mlistGAs = New SortedList(Of String, CBlockGASignals)

        goMouse.Busy()
        ' Fills strats and returns how many entries are valid.
        iNumStrategies = goVote.GetStrategiesInfo(strats, False)

        For iIndex As Integer = 0 To iNumStrategies - 1

            sName = strats(iIndex).sName
            sIniPath = UserAppPath & "\Strategies\" & sName & ".ots"

            If String.Compare(sName, msStrategy, True) <> 0 Then

                ds = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sIniPath)
                ds.Open()
                'does this strategy have any results?
                iUseSuffix = 0
                ' Probes up to five table-name prefixes: "GA Signals_Rules-", then "GA
                ' Signals1_Rules-" through "GA Signals4_Rules-", each with an L or S ending. For
                ' example, if only "GA Signals2_Rules-S" exists, the loop stops with iUseSuffix =
                ' 2. If none exists, bOK stays False and the strategy is not listed.
                Do
                    sSuffix = "GA Signals"
                    If iUseSuffix > 0 Then
                        sSuffix &= iUseSuffix
                    End If
                    sSuffix &= "_Rules-"
                    bOK = ds.TableExists(sSuffix & "L") OrElse ds.TableExists(sSuffix & "S")
                    If bOK Then
                        Exit Do
                    Else
                        iUseSuffix += 1
                    End If
                Loop While iUseSuffix <= 4

                If bOK Then

                    ' The section name uses the same numeric suffix the probe found, so "GA
                    ' Signals2" pairs with the "GA Signals2_Rules-" tables.
                    oIni = New CIni(sIniPath, "GA Signals" & IIf(iUseSuffix > 0, iUseSuffix, ""))
                    bDynamic = oIni.LoadData("GASettings", "Dynamic", False)
                    ' When the keys are missing, the start date falls back to today and the end
                    ' date to 1 January 1970.
                    ddLastTrained = oIni.LoadData("Samples", "StartDate", Today)
                    ddLastSaved = oIni.LoadData("Samples", "EndDate", #1/1/1970#)

                    tFitnessType = oIni.LoadData("FitnessType", "Value", 0)

                    ' Turns the stored fitness enum into a localized label for the Fitness column.
                    Select Case tFitnessType
                        Case CGeneticAlgorithm.enuFitnessType.enuProfit : sGAType = TL("Profit per Trade")
                        Case CGeneticAlgorithm.enuFitnessType.enuAPR : sGAType = TL("APR")
                        Case CGeneticAlgorithm.enuFitnessType.enuHitRate : sGAType = TL("Hit Rate")
                        Case CGeneticAlgorithm.enuFitnessType.enuSignalToNoise : sGAType = TL("Signal To Noise Ratio")
                        Case CGeneticAlgorithm.enuFitnessType.enuExcursion : sGAType = TL("Excursion")
                        Case CGeneticAlgorithm.enuFitnessType.enuWildersRisk : sGAType = TL("Fitness: Wilders Risk")
                        Case CGeneticAlgorithm.enuFitnessType.enuOmniLanguageFormula : sGAType = TL("OmniLanguage Formula")
                        Case CGeneticAlgorithm.enuFitnessType.enuEquityCurve : sGAType = TL("Equity Curve")
                    End Select

                    ' Loads the strategy's stop settings, returning the N-bars and NPP target
                    ' objects used to label the Target column.
                    InitStops(oIni, sIniPath, tradePlans, tStops, ictTargets, iptTargets, bExists, False)

                    ' Precedence: an enabled N-bars target wins, then NPP with its term, and
                    ' otherwise the strategy's own exits.
                    If (ictTargets.Enabled) Then
                        sTarget = TL("N-bars (" & ictTargets.ParameterValue(0).ToString & ")")
                    ElseIf (iptTargets.Enabled) Then
                        sTarget = TL("NPP ")
                        Select Case iptTargets.Term
                            Case enuTerm.enuTermShort : sTarget &= "(Short)"
                            Case enuTerm.enuTermMedium : sTarget &= "(Medium)"
                            Case enuTerm.enuTermLong : sTarget &= "(Long)"
                        End Select
                    Else
                        sTarget = TL("Strategy's Exits")
                    End If

                    oIni.Dispose()

                    ' Dynamic GA strategies are read but never added to the list.
                    If Not bDynamic Then

                        Dim drv As DataRowView

                        ' AddNew on the view creates a pending row; EndEdit commits it to the
                        ' table, unticked by default.
                        drv = mdvStrategies.AddNew

                        drv.Item("Select") = False
                        drv.Item("Strategy") = sName
                        drv.Item("Fitness") = sGAType
                        drv.Item("Target") = sTarget
                        drv.Item("DataStart") = ddLastTrained.ToString
                        drv.Item("DataEnd") = ddLastSaved.ToString
                        drv.EndEdit()

                    End If

                End If

                ' Closes the connection for every strategy that was opened, whether or not it was
                ' listed.
                ds.Close()

            End If

        Next

        goMouse.Done()

    End Sub

End Class
