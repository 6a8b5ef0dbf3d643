' Shows one consensus-matrix probe result in a dialog: a grid of the inputs that apply to the
' probe's long or short decision, plus labels for the score, the prediction, the actual outcome
' and the target setup. The constructor stores the probe, matrix and inputs first, then builds the
' table, marks the columns that draw themselves and loads their icons, binds a sorted view, fills
' the rows, and sets the labels. Each row's score comes from the matrix coefficient for that
' input's value, rescaled by the matrix. The owner-draw handler paints Long/Short icons in cells
' with that text, and the report button hands every probe value and condition to the matrix.
#Region " Compile Options "

Option Explicit On
Option Strict On

#End Region

#Region " Imports "

Imports System.Data
Imports System.Runtime.InteropServices
Imports EldeLin.modBase
Imports EldeLin.modFieldNames
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports OSUtility.modUtility
Imports OSUtility.CAIProbe
Imports OSUtility.modAITypes

#End Region

Friend Class frmBlockConsensusProbe

#Region " Public Methods "

    ''' <summary>
    ''' A NaN fActualValue means no actual outcome is known, and every label that depends on it
    ''' reads "Not Available"; nActualScore is used only when fActualValue is a number.
    ''' </summary>
    Friend Sub New(ByVal nSignal As EldeLin.enuSignals, ByVal nScore As Integer, _
                    ByVal colInputs As Collection, ByVal sNNInfo As String, _
                    ByVal nTargetType As OSConsensusMatrixSolver.CMatrix.enuTargetType, _
                    ByVal oStopNBar As EldeLin.CStopBase, ByVal oStopNPP As EldeLin.CStopBase, _
                    ByVal oProbe As OSUtility.CAIProbe, ByVal fPrediction As Single, _
                    ByVal fActualValue As Single, nActualScore As Integer, _
                    ByVal oMatrix As OSConsensusMatrixSolver.CMatrix, _
                    ByVal sUniqueID As String)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Probe
        mcolInputs = colInputs
        ' These fields must be set before SetupInputs runs, because it reads the probe results,
        ' the matrix coefficients and the input collection.
        moProbe = oProbe
        moMatrix = oMatrix
        msUniqueID = sUniqueID

        ' Setup dataview
        InitializeDataTable()
        ' Must run after InitializeComponent, since it looks up grid display columns by the names
        ' that InitializeDataTable gives the table columns.
        SetupGridDrawing()
        ' Binding has to happen before SetupInputs, which adds rows through mdvInputs.AddNew and
        ' would fail on an unset view.
        BindDataTables()

        ' Display inputs
        SetupInputs()
        SetupTarget(nTargetType, oStopNBar, oStopNPP)

        ' Display NNInfo
        lblInformation.Text = sNNInfo

        'Obtain Resource Assembly
        Dim oRes As New OSVotingEngineResource.VotingEngineResource
        Dim oMemStream As IO.Stream

        ' Pick correct icon
        Select Case nSignal
            ' Any signal other than long or short, such as no signal, gets the X icon.
            Case EldeLin.enuSignals.enuSignalsLong
                oMemStream = oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")
            Case EldeLin.enuSignals.enuSignalsShort
                oMemStream = oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")
            Case Else
                oMemStream = oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.X.ico")
        End Select

        ' Display cutoff and score info
        lblCutOff.Text = TL("Score: " & nScore)
        ' Math.Round widens the Single to Double and keeps five decimals, so 0.1234567 shows as
        ' 0.12346.
        lblPrediction.Text = TL("Predicted Value: " & Math.Round(fPrediction, 5))

        ' Check for target info
        If Single.IsNaN(fActualValue) Then
            lblActual.Text = TL("Actual Value: Not Available")
            lblError.Text = TL("Score Error: Not Available")
            lblActualScore.Text = TL("Actual Score: Not Available")
        Else
            lblActual.Text = TL("Actual Value: " & Math.Round(fActualValue, 5))
            ' A zero predicted score would make the relative error infinite or undefined, so it is
            ' reported as unavailable.
            If nScore = 0 Then
                lblError.Text = TL("Score Error: Not Available")
            Else
                ' Percent error relative to the predicted score: nScore 40 and nActualScore 50
                ' give |(50 - 40) / 40 * 100| = 25, shown as "25 %". The / operator returns a
                ' Double, so the integer scores are not truncated.
                lblError.Text = TL("Score Error: " & Math.Round(Math.Abs((nActualScore - nScore) / nScore * 100), 2) & " %")
            End If
            lblActualScore.Text = TL("Actual Score: " & nActualScore)
        End If

        ' Place image onto icon
        picFilterSignal.Image = Image.FromStream(oMemStream)

    End Sub

#End Region

#Region " Translate Form "

    ''' <summary>
    ''' Sets the captions of the fixed controls through TL; the data labels are set in the
    ''' constructor.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        'Set Captions
        fraNNScore.Text = TL("Consensus Score")
        fraInformation.Text = TL("Consensus Matrix Information")
        cmdOK.Text = TL("&OK")

    End Sub

#End Region

#Region " Private Methods "

    Private Sub InitializeDataTable()

        mdtInputs = New DataTable

        ' The view sorts on this numeric column, so rows appear in input-number order, not in the
        ' order they were added.
        mdtInputs.Columns.Add("Number", Type.GetType("System.Int16"))
        mdtInputs.Columns.Add("Variable", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Condition", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Symbol", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Timeframe", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Dynamic", Type.GetType("System.Boolean"))
        mdtInputs.Columns.Add("Result", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Bin Value", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Low Value", Type.GetType("System.String"))
        mdtInputs.Columns.Add("High Value", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Condition Result", Type.GetType("System.String"))
        mdtInputs.Columns.Add("Score", Type.GetType("System.Single"))
    End Sub

    Private Sub SetupGridDrawing()

        Dim oRes As New OSVotingEngineResource.VotingEngineResource
        Dim oMemStream As IO.Stream

        ' Setup own draw
        tdbInputs.Splits(0).DisplayColumns("Result").OwnerDraw = True
        ' Only these four columns are owner-drawn, so only they can show the Long/Short icons
        ' painted by tdbInputs_OwnerDrawCell.
        tdbInputs.Splits(0).DisplayColumns("Bin Value").OwnerDraw = True
        tdbInputs.Splits(0).DisplayColumns("Low Value").OwnerDraw = True
        tdbInputs.Splits(0).DisplayColumns("High Value").OwnerDraw = True

        ' Load images
        oMemStream = oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")
        ' Both icons are loaded once here and reused on every cell paint, so the paint handler
        ' does no resource lookups.
        moLongImage = Image.FromStream(oMemStream)
        oMemStream = oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")
        moShortImage = Image.FromStream(oMemStream)

    End Sub

    Private Sub BindDataTables()

        ' Bind edt
        mdvInputs = New DataView(mdtInputs)
        ' Sorting by the Int16 Number column gives numeric order (2 before 10), which a string
        ' sort would not.
        mdvInputs.Sort = "Number"
        tdbInputs.SetDataBinding(mdvInputs, "", True)

    End Sub

    Private Sub SetupInputs()

        Dim nScoreIndex As Integer
        Dim nInput As Integer
        Dim sResult As String
        Dim nResult As Integer
        Dim oInput As TypeInput
        Dim drv As DataRowView
        Dim sTimeframe As String
        Dim lLowRange As Single
        Dim lHighRange As Single
        Dim fScore As Single
        Dim fScoreRescale As Single
        Dim fActualInput As Single

        ' Setup score index
        nScoreIndex = 0

        ' Add input to table
        For nInput = 0 To mcolInputs.Count - 1

            ' Obtain input
            oInput = DirectCast(mcolInputs(nInput + 1), TypeInput)

            ' Make sure the input matches the decision
            If (moProbe.LongSig And oInput.nSignal <> enuAISignalType.enuShort) Or (Not moProbe.LongSig And oInput.nSignal <> enuAISignalType.enuLong) Then

                ' Get runtime value
                sResult = ""
                ' Inputs of short-only type are skipped for a long probe and long-only ones for a
                ' short probe. AIResults is indexed by nScoreIndex, the count of inputs kept so
                ' far, not by nInput, so its entries must line up with the kept inputs in
                ' collection order.
                fActualInput = moProbe.AIResults(nScoreIndex).Value
                nResult = 0
                ' NaN and values outside the Integer range leave nResult at 0. CInt rounds half to
                ' even, so 2.5 becomes 2 and 3.5 becomes 4.
                If Not Single.IsNaN(fActualInput) AndAlso _
                   fActualInput > CSng(Integer.MinValue) AndAlso _
                   fActualInput < CSng(Integer.MaxValue) Then

                    ' Value valid
                    nResult = CInt(fActualInput)

                End If

                ' Decode result
                If moProbe.AIResults(nScoreIndex).BoolOperator Then

                    ' Boolean
                    If nResult = 0 Then
                        ' Boolean operators decode 0 and 1 only; any other value leaves the result
                        ' text empty.
                        sResult = "False"
                    ElseIf nResult = 1 Then
                        sResult = "True"
                    End If

                ElseIf moProbe.AIResults(nScoreIndex).SystemBased Then

                    ' System based
                    If nResult = 1 Then
                        ' System-based results use 1 for Long, 2 for Short and 0 for No Signal;
                        ' other values leave the text empty. "Long" and "Short" later trigger icon
                        ' drawing in owner-drawn cells.
                        sResult = "Long"
                    ElseIf nResult = 2 Then
                        sResult = "Short"
                    ElseIf nResult = 0 Then
                        sResult = "No Signal"
                    End If

                Else

                    ' Real number
                    sResult = CStr(fActualInput)

                End If

                ' Add record
                drv = mdvInputs.AddNew

                ' Phase 2, Item #5
                drv.Item("Number") = oInput.nNumber
                drv.Item("Variable") = oInput.sFormula
                drv.Item("Condition") = oInput.sCondition
                drv.Item("Symbol") = oInput.sSymbol
                ' The timeframe offset is shown relative to the current bar: 3 gives "Current +
                ' 3", -2 gives "Current - 2", and 0 stays "Current".
                sTimeframe = "Current"
                If oInput.nTimeframe > 0 Then
                    sTimeframe &= " + " & oInput.nTimeframe.ToString
                End If
                If oInput.nTimeframe < 0 Then
                    sTimeframe &= " - " & Math.Abs(oInput.nTimeframe).ToString
                End If
                drv.Item("Timeframe") = sTimeframe
                drv.Item("Dynamic") = oInput.bDynamic

                ' Get scoring
                drv.Item("Result") = sResult

                ' Condition results
                drv.Item("Condition Result") = CStr(IIf(moProbe.AIResults(nScoreIndex).ConditionResult, "True", "False"))

                ' Get score
                fScore = moMatrix.GetCoefficient(nScoreIndex, _
                            moProbe.AIResults(nScoreIndex).Value, _
                            lLowRange, lHighRange, nResult)

                ' Translate score into rescale value
                fScoreRescale = moMatrix.RescaleScore(fScore)

                ' Check input type
                If oInput.nType <> enuAIMeasurementType.enuMeasurement And oInput.nType <> enuAIMeasurementType.enuFrequency Then

                    ' Input is not dynamic write the current result
                    drv.Item("Bin Value") = sResult
                    ' Inputs that are neither measurement nor frequency types have no bin range,
                    ' so the decoded result fills all three range columns. A system-based "Long"
                    ' or "Short" therefore shows as an icon in each of them.
                    drv.Item("Low Value") = sResult
                    drv.Item("High Value") = sResult

                Else

                    ' Input is dynamic
                    drv.Item("Bin Value") = CStr(nResult)
                    ' Measurement and frequency inputs show the integer bin value and the low and
                    ' high range values held in lLowRange and lHighRange after the GetCoefficient
                    ' call.
                    drv.Item("Low Value") = CStr(lLowRange)
                    drv.Item("High Value") = CStr(lHighRange)

                End If

                ' Write
                drv.Item("Score") = CStr(fScoreRescale)
                ' Commits the row begun by AddNew; without it the row stays in pending edit and is
                ' not part of the table.
                drv.EndEdit()

                ' Next score index
                nScoreIndex += 1

            End If

        Next

    End Sub

    Private Sub SetupTarget(ByVal nTargetType As OSConsensusMatrixSolver.CMatrix.enuTargetType, _
                            ByVal oStopNBar As EldeLin.CStopBase, ByVal oStopNPP As EldeLin.CStopBase)

        ' Notes:
        '   Shows Target Type, Number of bars, or Term

        ' Set the consensus target type
        Select Case nTargetType
            ' A target type not listed here leaves lblCalculation with its designer text.
            Case OSConsensusMatrixSolver.CMatrix.enuTargetType.enuTargetTypeProfitPerTrade
                lblCalculation.Text = TL("Calculation: Profit per Trade")
            Case OSConsensusMatrixSolver.CMatrix.enuTargetType.enuTargetTypeProfitPYear
                lblCalculation.Text = TL("Calculation: APR")
            Case OSConsensusMatrixSolver.CMatrix.enuTargetType.enuTargetTypeProfitPerTradeBinary
                lblCalculation.Text = TL("Calculation: Direction")
            Case OSConsensusMatrixSolver.CMatrix.enuTargetType.enuTargetTypeSignalToNoiseRatio
                lblCalculation.Text = TL("Calculation: Signal To Noise Ratio")
            Case OSConsensusMatrixSolver.CMatrix.enuTargetType.enuTargetTypeExcursion
                lblCalculation.Text = TL("Calculation: Excursion")
            Case OSConsensusMatrixSolver.CMatrix.enuTargetType.enuTargetTypeWildersRisk
                lblCalculation.Text = TL("Calculation: Wilders Risk")
            Case OSConsensusMatrixSolver.CMatrix.enuTargetType.enuTargetTypeVBAScript
                lblCalculation.Text = TL("Calculation: OmniLanguage Formula")
        End Select

        ' Check for number of bars target
        If oStopNBar.Enabled Then
            ' The N-bar target wins over the next-pivot-point target. If neither stop is enabled,
            ' the strategy's own exits are reported.
            lblTarget.Text = TL("Target: N-bars")
            ' The first stop parameter is shown as the bar count.
            lblTargetInfo.Text = TL("Number of bars: " & oStopNBar.ParameterValue(0).ToString)
            Exit Sub
        End If

        ' Check for next pivot point target
        If oStopNPP.Enabled Then
            lblTarget.Text = TL("Target: Next Pivot Point")
            Select Case oStopNPP.Term
                Case EldeLin.enuTerm.enuTermShort
                    lblTargetInfo.Text = "Term: Short"
                Case EldeLin.enuTerm.enuTermMedium
                    lblTargetInfo.Text = "Term: Medium"
                Case EldeLin.enuTerm.enuTermLong
                    lblTargetInfo.Text = "Term: Long"
            End Select
            Exit Sub
        End If

        'Else, 
        lblTarget.Text = TL("Target: Srategy's Exits")
        ' Clears any leftover designer text, since strategy exits have no extra parameter to show.
        lblTargetInfo.Text = ""

    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, _
                                    ByVal e As System.EventArgs) Handles cmdOK.Click

#If Not OSVotingEngineDebug Then
        Const PROCEDURE_NAME As String = "cmdOK_Click"

        Dim sNativeStackInfo As String = String.Empty
        ' In non-debug builds the When filter runs before the stack unwinds, so
        ' FilterNativeException can still read the native exception pointers into
        ' sNativeStackInfo. When it returns False, the exception passes through uncaught.
        Try
#End If
            Close()
#If Not OSVotingEngineDebug Then
        Catch oExc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackInfo, True)
        End Try
#End If

    End Sub

    Private Sub cmdReport_Click(ByVal sender As Object, _
                                ByVal e As System.EventArgs) Handles cmdReport.Click

#If Not OSVotingEngineDebug Then
        Const PROCEDURE_NAME As String = "cmdReport_Click"

        Dim sNativeStackInfo As String = String.Empty
        Try
#End If
            ' Declare local datatypes
            Dim nInput As Integer
            Dim lValues() As Single
            Dim oConditions() As Boolean

            ' Convert variables
            ReDim lValues(moProbe.AIResults.Count - 1)
            ReDim oConditions(moProbe.AIResults.Count - 1)
            For nInput = 0 To moProbe.AIResults.Count - 1

                ' Get input
                lValues(nInput) = moProbe.AIResults(nInput).Value
                ' Values and condition flags stay index-aligned, so the matrix can pair entry n of
                ' both arrays with input n.
                oConditions(nInput) = moProbe.AIResults(nInput).ConditionResult

            Next

            ' Display report
            moMatrix.DisplaySampleReport(msUniqueID, lValues, oConditions, moProbe.LongSig)

#If Not OSVotingEngineDebug Then
        Catch oExc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackInfo, True)
        End Try
#End If

    End Sub

    Private Sub tdbInputs_OwnerDrawCell(sender As Object, _
                                        e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbInputs.OwnerDrawCell

#If Not OSVotingEngineDebug Then
        Const PROCEDURE_NAME As String = "tdbInputs_OwnerDrawCell"

        Dim sNativeStackInfo As String = String.Empty
        Try
#End If

            Dim oBrush As SolidBrush

            ' Create background brush
            oBrush = New SolidBrush(e.Style.BackColor)
            e.Graphics.FillRectangle(oBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)

            ' Draw graphics
            If e.Text = "Long" Then
                e.Handled = True
                ' Draws the icon two pixels in from the cell's top-left corner at its natural
                ' size; no scaling to the cell is done.
                e.Graphics.DrawImage(moLongImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
            ElseIf e.Text = "Short" Then
                e.Handled = True
                e.Graphics.DrawImage(moShortImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
            End If

            ' Clean up
            oBrush.Dispose()

#If Not OSVotingEngineDebug Then
        Catch oExc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(oExc, Err.Number, Err.Description, oExc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackInfo, True)
        End Try
#End If

    End Sub

#End Region

#Region " Private Variables "

    ''' <summary>
    ''' Icons shared by all owner-drawn cells, set once in SetupGridDrawing.
    ''' </summary>
    Private moLongImage As Image
    Private moShortImage As Image
    ''' <summary>
    ''' Supplies LongSig, which picks the inputs shown and the report direction, and AIResults,
    ''' whose Value and ConditionResult feed both the grid and the report.
    ''' </summary>
    Private moProbe As OSUtility.CAIProbe
    ''' <summary>
    ''' Maps each kept input's value to a coefficient and rescales it for the Score column; it also
    ''' produces the sample report.
    ''' </summary>
    Private moMatrix As OSConsensusMatrixSolver.CMatrix
    ''' <summary>
    ''' Passed unchanged to DisplaySampleReport.
    ''' </summary>
    Private msUniqueID As String
    Private mdtInputs As DataTable
    ''' <summary>
    ''' The grid is bound to this sorted view, not to the table directly, and new rows are added
    ''' through it.
    ''' </summary>
    Private mdvInputs As DataView
    ''' <summary>
    ''' A one-based Visual Basic Collection of TypeInput items, so SetupInputs reads item nInput +
    ''' 1.
    ''' </summary>
    Private mcolInputs As Collection

#End Region

End Class
