' Shows the result of probing one genetic-algorithm signal rule: a grid of the genes that take
' part in the rule, with each gene's value, bin range and required bin, plus the fitness and
' target setup, the last GA run information and the rule's statistics. The constructor calls the
' setup steps in a fixed order: the table schema before binding, icons before any cell is drawn,
' and grid rows added through the sorted view. While rows are built, mdicGeneRows records each
' row's index into the probe's AIResults. The context menu and double-click use that map to open
' the bins dialog for the right gene. The two report buttons rebuild a GA object from the stored
' path and ID to fetch the rule's data samples.
Imports EldeLin

Partial Friend Class frmBlockGASignalsProbe
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Long and short icons from the resource assembly, drawn in the Result and Bin Req cells and
    ''' shown in picResult when a rule is present.
    ''' </summary>
    Dim moLongImage As Image
    Dim moShortImage As Image

    ''' <summary>
    ''' Kept so cmdSamplesReports_Click can rebuild the GA object and read its settings after
    ''' construction.
    ''' </summary>
    Dim msUniqueID As String
    Dim msPath As String

    ''' <summary>
    ''' Its AIResults and RuleReqBin arrays are indexed by a counter that advances only over genes
    ''' matching the probe's long or short direction, not by position in mcolGenes.
    ''' </summary>
    Dim moProbe As OSUtility.CAIProbe
    Dim mdtGenes As DataTable
    ''' <summary>
    ''' Sorted by Number, so grid order can differ from insertion order; that is why row positions
    ''' are mapped through mdicGeneRows.
    ''' </summary>
    Dim mdvGenes As DataView
    ''' <summary>
    ''' One-based Collection of OSUtility.TypeInput items.
    ''' </summary>
    Dim mcolGenes As Collection
    ''' <summary>
    ''' Passed unchanged to GetRuleDataSamples.
    ''' </summary>
    Dim manSigTypes() As Integer
    ''' <summary>
    ''' Shown as the result and required value of symbol genes; msGroup plays the same role for
    ''' group genes.
    ''' </summary>
    Dim msSymbol As String
    Dim msGroup As String
    ''' <summary>
    ''' Gene numbers whose grid rows are painted gray; Nothing turns the gray painting off.
    ''' </summary>
    Dim manDisabledGenes() As Integer
    ' Maps each grid row to its position in AIResults.
    Dim mdicGeneRows As New System.Collections.Generic.Dictionary(Of DataRow, Integer)

    ''' <summary>
    ''' Setup order matters: SetupGridDrawing loads the icons before binding can trigger drawing,
    ''' and SetupChromosome fills rows only after BindDataTables has created mdvGenes. SetupInfo
    ''' fills bSamples by reference, and SetupRule then reads it.
    ''' </summary>
    Public Sub New(ByVal colGenes As Collection, ByVal oProbe As OSUtility.CAIProbe, ByVal nFitnessType As OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuFitnessType, ByVal sPath As String, ByVal sUniqueID As String, ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase, ByVal anSigTypes() As Integer, ByVal sSymbol As String, ByVal sGroup As String, ByVal anDisabled() As Integer)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        mcolGenes = colGenes
        moProbe = oProbe
        msPath = sPath
        msUniqueID = sUniqueID
        manSigTypes = anSigTypes
        msSymbol = sSymbol
        msGroup = sGroup
        manDisabledGenes = anDisabled

        InitializeDataTable()

        SetupGridDrawing()

        BindDataTables()

        SetupChromosome()

        SetupFitness(nFitnessType, oStopNBar, oStopNPP)

        Dim bSamples As Boolean

        SetupInfo(sPath, sUniqueID, bSamples)

        SetupRule(bSamples)

    End Sub

    ''' <summary>
    ''' Column order matches display column indexes 0 to 10 in SetupGridDrawing, and OwnerDrawCell
    ''' reads Number as item 0.
    ''' </summary>
    Private Sub InitializeDataTable()
        mdtGenes = New DataTable
        ' Number and Bin are Int16 columns, so stored values must fit in -32768 to 32767.
        mdtGenes.Columns.Add("Number", System.Type.GetType("System.Int16"))
        mdtGenes.Columns.Add("Gene", System.Type.GetType("System.String"))
        mdtGenes.Columns.Add("Symbol", System.Type.GetType("System.String"))
        mdtGenes.Columns.Add("Timeframe", System.Type.GetType("System.String"))
        mdtGenes.Columns.Add("Dynamic", System.Type.GetType("System.Boolean"))
        mdtGenes.Columns.Add("Req", System.Type.GetType("System.Boolean"))
        mdtGenes.Columns.Add("Result", System.Type.GetType("System.String"))
        mdtGenes.Columns.Add("Bin", System.Type.GetType("System.Int16"))
        mdtGenes.Columns.Add("Min", System.Type.GetType("System.String"))
        mdtGenes.Columns.Add("Max", System.Type.GetType("System.String"))
        mdtGenes.Columns.Add("Bin Req", System.Type.GetType("System.String"))

    End Sub

    Private Sub BindDataTables()
        mdvGenes = New DataView(mdtGenes)
        mdvGenes.Sort = "Number"

        tdbChromosome.SetDataBinding(mdvGenes, "", True)

    End Sub

    ''' <summary>
    ''' Owner drawing is switched on for all eleven columns so OwnerDrawCell fires for every cell,
    ''' both for the icons and for the gray background of disabled genes.
    ''' </summary>
    Private Sub SetupGridDrawing()
        ' The instance is created only to reach its assembly's embedded resources.
        Dim oVERes As Object = New OSVotingEngineResource.VotingEngineResource()
        tdbChromosome.Splits(0).DisplayColumns(0).OwnerDraw = True 'Number
        tdbChromosome.Splits(0).DisplayColumns(1).OwnerDraw = True 'Gene
        tdbChromosome.Splits(0).DisplayColumns(2).OwnerDraw = True 'Symbol
        tdbChromosome.Splits(0).DisplayColumns(3).OwnerDraw = True 'Timeframe
        tdbChromosome.Splits(0).DisplayColumns(4).OwnerDraw = True 'Dynamic
        tdbChromosome.Splits(0).DisplayColumns(5).OwnerDraw = True 'Req
        tdbChromosome.Splits(0).DisplayColumns(6).OwnerDraw = True 'Result
        tdbChromosome.Splits(0).DisplayColumns(7).OwnerDraw = True 'Bin
        tdbChromosome.Splits(0).DisplayColumns(8).OwnerDraw = True 'Min
        tdbChromosome.Splits(0).DisplayColumns(9).OwnerDraw = True 'Max
        tdbChromosome.Splits(0).DisplayColumns(10).OwnerDraw = True 'Bin Req

        Dim ioStrm As System.IO.Stream

        ' The resource names must match the embedded names exactly. The streams stay open, which
        ' Image.FromStream needs for as long as the image is used.
        ioStrm = oVERes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")
        moLongImage = System.Drawing.Image.FromStream(ioStrm)
        ioStrm = oVERes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")
        moShortImage = System.Drawing.Image.FromStream(ioStrm)
    End Sub

    ''' <summary>
    ''' Unlisted fitness types leave lblFitness with its designer text. For the target, an enabled
    ''' N-bar stop takes precedence over the next-pivot-point stop; if neither is enabled, the
    ''' strategy's own exits are used. For example, an N-bar stop with ParameterValue(0) = 5 gives
    ''' "Number of bars: 5".
    ''' </summary>
    Private Sub SetupFitness(ByVal nFitnessType As OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuFitnessType, ByVal oStopNBar As CStopBase, ByVal oStopNPP As CStopBase)
        Select Case nFitnessType
            Case OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuFitnessType.enuProfit
                lblFitness.Text = TL("Fitness: Profit per Trade")
            Case OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuFitnessType.enuAPR
                lblFitness.Text = TL("Fitness: APR")
            Case OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuFitnessType.enuHitRate
                lblFitness.Text = TL("Fitness: Hit Rate")
            Case OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuFitnessType.enuSignalToNoise
                lblFitness.Text = TL("Fitness: Signal To Noise Ratio")
            Case OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuFitnessType.enuExcursion
                lblFitness.Text = TL("Fitness: Excursion")
            Case OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuFitnessType.enuWildersRisk
                lblFitness.Text = TL("Fitness: Wilders Risk")
            Case OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuFitnessType.enuOmniLanguageFormula
                lblFitness.Text = TL("Fitness: OmniLanguage Formula")
            Case OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuFitnessType.enuEquityCurve
                lblFitness.Text = TL("Fitness: Equity Curve")
        End Select

        If oStopNBar.Enabled Then
            lblTarget.Text = TL("Target: N-bars")
            lblTargetInfo.Text = TL("Number of bars: " & oStopNBar.ParameterValue(0).ToString)
        ElseIf oStopNPP.Enabled Then
            lblTarget.Text = TL("Target: Next Pivot Point")

            ' A term outside the three cases leaves lblTargetInfo unchanged.
            Select Case oStopNPP.Term
                Case enuTerm.enuTermShort
                    lblTargetInfo.Text = "Term: Short"
                Case enuTerm.enuTermMedium
                    lblTargetInfo.Text = "Term: Medium"
                Case enuTerm.enuTermLong
                    lblTargetInfo.Text = "Term: Long"
            End Select
        Else
            lblTarget.Text = TL("Target: Strategy's Exits")
            lblTargetInfo.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Builds a separate GA object on the same path and name as the probe. sInfo, sLastRunInfo,
    ''' sRuleStats and bSamples are passed to CheckKBs and read afterwards.
    ''' </summary>
    Private Sub SetupInfo(ByVal sPath As String, ByVal sUniqueID As String, ByRef bSamples As Boolean)
        Dim oGA As New OSGeneticAlgorithmSolver.CGeneticAlgorithm
        Dim sInfo As String = ""
        Dim sLastRunInfo As String = ""
        Dim sRuleStats As String = ""

        oGA.Path = sPath
        oGA.Name = sUniqueID
        oGA.Dynamic = moProbe.Dynamic


        ' A non-dynamic probe passes the default Date value.
        Dim dtDynamicDate As Date = Nothing

        If moProbe.Dynamic Then
            dtDynamicDate = moProbe.DynamicDate
        End If

        oGA.CheckKBs(dtDynamicDate, False, False, bSamples, sInfo, sLastRunInfo, sRuleStats, 0, 0)
        ' Empty info and empty last-run text are both taken to mean that no GA run exists.
        If sInfo.Length = 0 And sLastRunInfo.Length = 0 Then
            lblInformation.Text = TL("The Genetic Algorithm was not run yet.")
        Else
            lblInformation.Text = sInfo & vbCrLf & vbCrLf & sLastRunInfo & vbCrLf & sRuleStats
        End If
    End Sub

    ''' <summary>
    ''' Walks mcolGenes in order and keeps only genes that match the probe's direction. Each kept
    ''' gene is formatted as one of four kinds: boolean, symbol or group, system-based signal, or
    ''' numeric binned value. A grid row is added only when its required bin is not -1.
    ''' </summary>
    Private Sub SetupChromosome()
        Dim sResult As String
        Dim sMin As String
        Dim sMax As String
        Dim sReq As String
        Dim nGeneRow As Integer = 0
        Dim oInput As OSUtility.TypeInput
        Dim sTimeframe As String

        ' The collection is one-based, hence Item(i + 1).
        For i = 0 To mcolGenes.Count - 1
            oInput = CType(mcolGenes.Item(i + 1), OSUtility.TypeInput)
            ' Not binds tighter than And, and And tighter than Or. A long probe keeps every gene
            ' except short-only ones, and a short probe keeps every gene except long-only ones;
            ' for example, a long probe skips an enuShort gene without advancing nGeneRow.
            If (moProbe.LongSig And oInput.nSignal <> OSUtility.enuAISignalType.enuShort) Or Not moProbe.LongSig And oInput.nSignal <> OSUtility.enuAISignalType.enuLong Then
                sResult = ""
                sMin = ""
                sMax = ""
                sReq = ""
                ' Boolean genes map 0 and 1 to False and True, and a required bin of -1 to Don't
                ' Care; other values leave the text blank.
                If moProbe.AIResults(nGeneRow).BoolOperator Then

                    If moProbe.RuleReqBin(nGeneRow) = 0 Then
                        sReq = "False"
                    ElseIf moProbe.RuleReqBin(nGeneRow) = 1 Then
                        sReq = "True"
                    ElseIf moProbe.RuleReqBin(nGeneRow) = -1 Then
                        sReq = TL("Don't Care")
                    End If

                    If moProbe.AIResults(nGeneRow).Value = 0 Then
                        sResult = "False"
                        sMin = ""
                        sMax = ""
                    ElseIf moProbe.AIResults(nGeneRow).Value = 1 Then
                        sResult = "True"
                        sMin = ""
                        sMax = ""
                    End If
                ElseIf moProbe.AIResults(nGeneRow).Symbol Or moProbe.AIResults(nGeneRow).Group Then
                    If moProbe.RuleReqBin(nGeneRow) = -1 Then
                        sReq = TL("Don't Care")
                    ElseIf moProbe.AIResults(nGeneRow).Symbol Then
                        sReq = msSymbol
                    Else
                        sReq = msGroup
                    End If

                    If moProbe.AIResults(nGeneRow).Symbol Then
                        sResult = msSymbol
                    Else
                        sResult = msGroup
                    End If

                    sMin = ""
                    sMax = ""
                ElseIf moProbe.AIResults(nGeneRow).SystemBased Then
                    If Not moProbe.RuleReqBin Is Nothing Then
                        If moProbe.RuleReqBin(nGeneRow) = 1 Then
                            sReq = "Long"
                        ElseIf moProbe.RuleReqBin(nGeneRow) = 2 Then
                            sReq = "Short"
                        ElseIf moProbe.RuleReqBin(nGeneRow) = -1 Then
                            sReq = TL("Don't Care")
                        ElseIf moProbe.RuleReqBin(nGeneRow) = 0 Then
                            sReq = TL("No Signal")
                        End If
                    End If

                    sMin = ""
                    sMax = ""

                    If moProbe.AIResults(nGeneRow).Value = 1 Then
                        sResult = "Long"
                    ElseIf moProbe.AIResults(nGeneRow).Value = 2 Then
                        sResult = "Short"
                    ElseIf moProbe.AIResults(nGeneRow).Value = 0 Then
                        sResult = "No Signal"
                    End If
                Else
                    ' Bins holds the bin boundaries. With Bins = {10, 20, 30} (upper bound 2), Bin
                    ' 0 gives Max 10 only, Bin 2 gives Min 20 and Max 30, and Bin 3 fails 2 < 2,
                    ' giving Min 30 with no Max.
                    sResult = moProbe.AIResults(nGeneRow).Value
                    If moProbe.AIResults(nGeneRow).Bin = 0 Then
                        sMin = ""
                        sMax = moProbe.AIResults(nGeneRow).Bins(0)
                    ElseIf moProbe.AIResults(nGeneRow).Bin - 1 < moProbe.AIResults(nGeneRow).Bins.GetUpperBound(0) Then
                        sMin = moProbe.AIResults(nGeneRow).Bins(moProbe.AIResults(nGeneRow).Bin - 1)
                        sMax = moProbe.AIResults(nGeneRow).Bins(moProbe.AIResults(nGeneRow).Bin)
                    Else
                        sMin = moProbe.AIResults(nGeneRow).Bins(moProbe.AIResults(nGeneRow).Bin - 1)
                        sMax = ""
                    End If
                    If Not moProbe.RuleReqBin Is Nothing Then
                        If moProbe.RuleReqBin(nGeneRow) = -1 Then
                            sReq = TL("Don't Care")
                        Else
                            ' A numeric required bin is shown as its number converted to text.
                            sReq = moProbe.RuleReqBin(nGeneRow)
                        End If
                    End If
                End If

                ' Genes the rule does not care about get no row, but nGeneRow still advances
                ' below, so later rows keep their correct AIResults index.
                If Not moProbe.RuleReqBin(nGeneRow) = -1 Then
                    Dim drv As DataRowView

                    ' AddNew and EndEdit commit the row into mdtGenes, and the sorted view then
                    ' places it by Number.
                    drv = mdvGenes.AddNew

                    drv("Number") = oInput.nNumber
                    drv("Gene") = oInput.sFormula
                    drv("Symbol") = oInput.sSymbol
                    ' For example, nTimeframe 2 gives "Current + 2" and -1 gives "Current - 1".
                    sTimeframe = "Current"
                    If oInput.nTimeframe > 0 Then sTimeframe += " + " + oInput.nTimeframe.ToString
                    If oInput.nTimeframe < 0 Then sTimeframe += " - " + Math.Abs(oInput.nTimeframe).ToString
                    drv("Timeframe") = sTimeframe
                    drv("Dynamic") = oInput.bDynamic
                    drv("Req") = oInput.bRequired
                    drv("Result") = sResult
                    drv("Bin") = moProbe.AIResults(nGeneRow).Bin
                    drv("Min") = sMin
                    drv("Max") = sMax
                    drv("Bin Req") = sReq

                    drv.EndEdit()
                    ' Keyed on the committed DataRow, which stays the same object however the view
                    ' is sorted.
                    mdicGeneRows(drv.Row) = nGeneRow
                End If
                nGeneRow += 1
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Statistics are rounded to two decimals, and fitness and hit rate carry a percent sign. The
    ''' direction icon appears only for a nonzero Rule. Both sample buttons also need the bSamples
    ''' flag set in SetupInfo.
    ''' </summary>
    Private Sub SetupRule(ByVal bSamples As Boolean)
        lblRule.Text = TL("Using Rule: ")
        lblRuleValue.Text = moProbe.Rule.ToString

        lblFitnessResult.Text = TL("Fitness Result: ")
        lblFitnessResultValue.Text = Math.Round(moProbe.Fitness, 2).ToString & " %"

        lblHitRate.Text = TL("Hit Rate: ")
        lblHitRateValue.Text = Math.Round(moProbe.HitRate, 2).ToString & " %"

        lblStdDev.Text = TL("Standard Deviation: ")
        lblStdDevValue.Text = Math.Round(moProbe.StdDev, 2).ToString

        'here APR is either the APR of the entire system or just the daily APR.
        lblAPR.Text = TL("APR: ")
        lblAPRValue.Text = Math.Round(moProbe.APR, 2).ToString

        lblHits.Text = TL("Hits: ")
        lblHitsValue.Text = Math.Round(CDec(moProbe.Hits), 2).ToString

        lblProfitPerTrade.Text = TL("Profit Per Trade: ")
        lblProfitPerTradeValue.Text = Math.Round(moProbe.ProfitPerTrade, 2).ToString

        If moProbe.Rule <> 0 Then
            If moProbe.LongSig Then
                picResult.Image = moLongImage
            Else
                picResult.Image = moShortImage
            End If
        End If

        cmdRuleInfo.Enabled = bSamples And moProbe.Rule <> 0
        cmdScatterPlot.Enabled = bSamples And moProbe.Rule <> 0
        cmdScatterPlot.Visible = True
    End Sub

    ''' <summary>
    ''' Captions set in the setup methods are translated there; this sets only the static captions.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("GA Signals Probe")
        Me.cmdOK.Text = TL("&OK")
        Me.fraGenes.Text = TL("Genes")
        Me.fraFitness.Text = TL("Fitness Function")
        Me.fraInformation.Text = TL("Genetic Algorithm Information")
        Me.lblResult.Text = TL("Result:")
    End Sub
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Const sPROCEDURE As String = "cmdOK_Click"

        Dim sTrace As String = String.Empty

        Try
            Me.Close()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTrace)
            ' The Catch runs only when FilterNativeException accepts the exception from its
            ' exception pointers; the sTrace text it fills is added to the logged stack.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' In the Result and Bin Req columns, the background is filled, and a "Long" or "Short" text is
    ''' replaced by its icon drawn 2 pixels inside the cell. Handled is set so the grid draws no
    ''' text over it. Other texts keep Handled False and draw normally. The gray check then runs for
    ''' every column.
    ''' </summary>
    Private Sub tdbChromosome_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbChromosome.OwnerDrawCell
        Const sPROCEDURE As String = "tdbChromosome_OwnerDrawCell"

        Dim sTrace As String = String.Empty

        Try
            Dim nGeneNumber As Integer
            ' The column's text form is compared to the names without regard to case.
            If String.Compare(e.Column.ToString, "Result", True) = 0 OrElse String.Compare(e.Column.ToString, "Bin Req", True) = 0 Then
                Dim bg As New SolidBrush(e.Style.BackColor)

                e.Graphics.FillRectangle(bg, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)

                If e.Text = "Long" Then
                    e.Handled = True
                    e.Graphics.DrawImage(moLongImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
                ElseIf e.Text = "Short" Then
                    e.Handled = True
                    e.Graphics.DrawImage(moShortImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
                End If

                bg.Dispose()
            End If

            'Draws disabled data items. 
            If manDisabledGenes Is Nothing Then Return
            ' e.Row is a position in the sorted view, and item 0 is the Number column.
            nGeneNumber = mdvGenes.Item(e.Row).Item(0)
            If manDisabledGenes.Contains(nGeneNumber) Then
                e.Style.BackColor = Color.Gray
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' A right-click on a row selects only that row and moves Bookmark to it, so the menu handler
    ''' opened from here reads the clicked gene. RowContaining returns -1 below the last row, and
    ''' then nothing happens.
    ''' </summary>
    Private Sub tdbChromosome_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbChromosome.MouseUp
        Const sPROCEDURE As String = "tdbChromosome_MouseUp"

        Dim sTrace As String = String.Empty

        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
                If tdbChromosome.RowContaining(e.Y) > -1 Then
                    tdbChromosome.SelectedRows.Clear()
                    tdbChromosome.SelectedRows.Add(tdbChromosome.RowContaining(e.Y))
                    tdbChromosome.Bookmark = tdbChromosome.RowContaining(e.Y)
                    If e.Button = Windows.Forms.MouseButtons.Right Then cmGeneMenu.Show(tdbChromosome, New System.Drawing.Point(e.X, e.Y))
                End If
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Turns a view position into an AIResults index through the row map. For example, genes
    ''' numbered 5 then 2 are stored with indexes 0 and 1; sorting puts gene 2 first, so bookmark 0
    ''' returns 1.
    ''' </summary>
    Private Function GeneRowIndex(ByVal nBookmark As Integer) As Integer
        Return mdicGeneRows(mdvGenes.Item(nBookmark).Row)
    End Function

    ''' <summary>
    ''' Opens the bins dialog modally for the row picked by the right-click, passing the gene's kind
    ''' flags and boundaries, and disposes it after it closes.
    ''' </summary>
    Private Sub mnuGeneRanges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGeneRanges.Click
        Const sPROCEDURE As String = "mnuGeneRanges_Click"

        Dim sTrace As String = String.Empty

        Try
            Dim ofrmBins As frmBlockGASignalsProbeBins
            ' The grid bookmark is mapped to its index into AIResults.
            Dim nIndex As Integer = GeneRowIndex(tdbChromosome.Bookmark)
            ofrmBins = New frmBlockGASignalsProbeBins(moProbe.AIResults(nIndex).SystemBased, moProbe.AIResults(nIndex).BoolOperator, moProbe.AIResults(nIndex).Bins)
            ofrmBins.ShowDialog()
            ofrmBins.Dispose()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' DoubleClick arguments carry no position, so the cursor is converted to grid coordinates to
    ''' find and select the row before opening the same dialog as the context menu.
    ''' </summary>
    Private Sub tdbChromosome_DoubleClick(ByVal Sender As Object, ByVal e As System.EventArgs) Handles tdbChromosome.DoubleClick
        Const sPROCEDURE As String = "tdbChromosome_DoubleClick"

        Dim sTrace As String = String.Empty

        Try
            Dim oCurPos As Point
            Dim ofrmBins As frmBlockGASignalsProbeBins
            oCurPos = tdbChromosome.PointToClient(Control.MousePosition)
            If tdbChromosome.RowContaining(oCurPos.Y) > -1 Then
                tdbChromosome.SelectedRows.Clear()
                tdbChromosome.SelectedRows.Add(tdbChromosome.RowContaining(oCurPos.Y))
                tdbChromosome.Bookmark = tdbChromosome.RowContaining(oCurPos.Y)
                Dim nIndex As Integer = GeneRowIndex(tdbChromosome.Bookmark)
                ofrmBins = New frmBlockGASignalsProbeBins(moProbe.AIResults(nIndex).SystemBased, moProbe.AIResults(nIndex).BoolOperator, moProbe.AIResults(nIndex).Bins)
                ofrmBins.ShowDialog()
                ofrmBins.Dispose()
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Both buttons share this handler, and sender decides which output is produced. A fresh GA
    ''' object is rebuilt from the stored path and ID, with its settings read from the GASettings
    ''' section, and then loads the data for the probe's direction and dynamic date.
    ''' </summary>
    Private Sub cmdSamplesReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdScatterPlot.Click, cmdRuleInfo.Click
        Const sPROCEDURE As String = "cmdSamplesReports_Click"

        Dim sTrace As String = String.Empty

        Dim oIni As OSUtility.CIni
        Dim nGenes As Integer
        Dim oSamples As DataTable
        Dim oData As DataSet = Nothing

        Try
            Dim oGA As New OSGeneticAlgorithmSolver.CGeneticAlgorithm

            'check if the file is empty or not
            oIni = New OSUtility.CIni(msPath, msUniqueID)
            oGA.Path = msPath
            oGA.Name = msUniqueID
            oGA.Genes = mcolGenes.Count
            oGA.Discretization = oIni.LoadData("GASettings", "Discretization", 8)
            oGA.Dynamic = oIni.LoadData("GASettings", "Dynamic", False)
            oIni.Dispose()

            ' The gene count depends on direction: long flags for a long probe, short flags
            ' otherwise.
            nGenes = oGA.GetNumGenes(moProbe.LongSig, Not moProbe.LongSig)
            oGA.LoadGrid(msUniqueID, nGenes, moProbe.LongSig, moProbe.DynamicDate)

            oGA.LoadSymbolAndGroupIDs()

            ' oData starts as Nothing and is passed in; the rules report later reads it. If no
            ' samples are returned, the handler leaves without showing anything.
            oSamples = oGA.GetRuleDataSamples(moProbe.Rule, moProbe.LongSig, manSigTypes, moProbe.Dynamic, moProbe.DynamicStartDate, moProbe.DynamicDate, oData)
            If oSamples Is Nothing Then Exit Sub

            ' Rule Info builds a report from the rule and oData; the other button shows the
            ' samples in a modal scatter form.
            If sender Is cmdRuleInfo Then
                Dim ofrmGARulesReport As MiviVio.CGARulesReport

                ofrmGARulesReport = New MiviVio.CGARulesReport
                ofrmGARulesReport.Initialize(msUniqueID, moProbe.Rule, oData)

                ofrmGARulesReport.GenerateReport(False)
            Else
                Dim ofrmSignalScatter As frmBlockGASignalsScatter

                ofrmSignalScatter = New frmBlockGASignalsScatter(oSamples, moProbe.LongSig)
                ofrmSignalScatter.ShowDialog()
            End If

            ' Both tables are released after the report or the scatter form has been produced.
            oData.Dispose()
            oSamples.Dispose()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, True)
        End Try
    End Sub
End Class
