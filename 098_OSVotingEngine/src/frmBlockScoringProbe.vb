' Shows one neural network score for a single block, with the inputs behind it, in a read-only
' dialog. The constructor caches the input collection and the probe, then builds a six-column
' table, loads the Long and Short icons, binds a sorted view of the table to the grid and adds one
' row per matching input. It then fills the calculation and target labels and the score,
' prediction and error labels. These steps must run in that order, because rows are added through
' the view that BindDataTables creates. While the grid paints, the owner-draw handler swaps the
' Result text "Long" or "Short" for the cached icons.
Imports System.IO
Imports EldeLin.modLocalize
Imports OSUtility
Imports OSUtility.modAITypes
Imports OSNeuralNetworkSolver
Imports EldeLin
Imports OSVotingEngineResource

Friend Class frmBlockScoringProbe
    Inherits frmBase

    '=========================================================================
    ' Declarations
    '=========================================================================

    Private moLongImage As Image
    ''' <summary>
    ''' Loaded once by SetupGridDrawing and reused for every owner-drawn Result cell.
    ''' </summary>
    Private moShortImage As Image
    ''' <summary>
    ''' LongSig decides which inputs are listed, and AIResults holds one result per listed input, in
    ''' listing order.
    ''' </summary>
    Private moProbe As CAIProbe

    ''' <summary>
    ''' Backing table for the grid. Rows reach it through mdvNNInputs rather than being added to it
    ''' directly.
    ''' </summary>
    Private mdtNNInputs As DataTable
    Private mdvNNInputs As DataView

    ''' <summary>
    ''' A VB Collection, so its items are read 1-based in SetupInputs.
    ''' </summary>
    Private mcolInputs As Collection


    '=========================================================================
    ' Procedures
    '=========================================================================

    Friend Sub New(ByVal nSignal As enuSignals, _
                   ByVal nScore As Integer, _
                   ByVal colInputs As Collection, _
                   ByVal sNNInfo As String, _
                   ByVal nTargetType As CNeuralNetwork.enuTargetType, _
                   ByVal oStopNBar As CStopBase, _
                   ByVal oStopNPP As CStopBase, _
                   ByVal oProbe As CAIProbe, _
                   ByVal fPrediction As Single, _
                   ByVal fActualValue As Single, _
                   ByVal nActualScore As Integer)

        InitializeComponent()

        ' Cache the properties.
        mcolInputs = colInputs
        moProbe = oProbe

        ' Set up the views.
        InitializeDataTable()
        ' SetupInputs calls mdvNNInputs.AddNew, so BindDataTables has to run before it.
        SetupGridDrawing()
        BindDataTables()
        SetupInputs()
        SetupTarget(nTargetType, oStopNBar, oStopNPP)

        ' Show the network information.
        lblInformation.Text = sNNInfo

        ' Show the used signals
        Dim oRes As New VotingEngineResource
        Dim oStream As System.IO.Stream

        ' Only the icon stream is chosen here. Any signal other than long or short gets the X
        ' icon, and the image is loaded from the stream at the end of the constructor.
        Select Case nSignal
            Case enuSignals.enuSignalsLong
                oStream = oRes.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")
            Case enuSignals.enuSignalsShort
                oStream = oRes.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")
            Case Else
                oStream = oRes.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.X.ico")
        End Select

        lblCutOff.Text = TL("Score: " & nScore)

        lblPrediction.Text = TL("Predicted Value: " & Math.Round(fPrediction, 5))
        ' A NaN actual value means no outcome is known, so all three actual-based labels say it is
        ' not available.
        If Single.IsNaN(fActualValue) Then

            lblActual.Text = TL("Actual Value: Not Available")
            lblError.Text = TL("Score Error: Not Available")
            lblActualScore.Text = TL("Actual Score: Not Available")

        Else

            lblActual.Text = TL("Actual Value: " & Math.Round(fActualValue, 5))
            ' A zero score would divide by zero. For example, with score 40 and actual score 50
            ' the label reads |(50 - 40) / 40 * 100| = 25 %.
            If nScore = 0 Then
                lblError.Text = TL("Score Error: Not Available")
            Else
                lblError.Text = TL("Score Error: " & Math.Round(Math.Abs((nActualScore - nScore) / nScore * 100), 2) & " %")
            End If
            lblActualScore.Text = TL("Actual Score: " & nActualScore)

        End If


        picFilterSignal.Image = System.Drawing.Image.FromStream(oStream)
    End Sub


    Private Sub InitializeDataTable()

        ' Number is kept as Int16 and serves as the sort key of the view, so the grid lists inputs
        ' by number and not by insertion order.
        mdtNNInputs = New DataTable
        mdtNNInputs.Columns.Add("Number", System.Type.GetType("System.Int16"))
        mdtNNInputs.Columns.Add("Input", System.Type.GetType("System.String"))
        mdtNNInputs.Columns.Add("Symbol", System.Type.GetType("System.String"))
        mdtNNInputs.Columns.Add("Timeframe", System.Type.GetType("System.String"))
        mdtNNInputs.Columns.Add("Dynamic", System.Type.GetType("System.Boolean"))
        mdtNNInputs.Columns.Add("Result", System.Type.GetType("System.String"))

    End Sub


    Private Sub SetupGridDrawing()

        Dim oRes As New VotingEngineResource
        ' Turns on owner drawing for the Result column so that tdbInputs_OwnerDrawCell can replace
        ' the text with icons.
        tdbInputs.Splits(0).DisplayColumns("Result").OwnerDraw = True

        Dim oStream As System.IO.Stream = oRes.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")

        moLongImage = System.Drawing.Image.FromStream(oStream)

        oStream = oRes.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")

        moShortImage = System.Drawing.Image.FromStream(oStream)

    End Sub


    Private Sub BindDataTables()

        mdvNNInputs = New DataView(mdtNNInputs)
        mdvNNInputs.Sort = "Number"
        tdbInputs.SetDataBinding(mdvNNInputs, "", True)

    End Sub


    Private Sub SetupInputs()

        Dim nCount As Integer
        Dim nInputCount As Integer
        Dim sValue As String
        Dim Input As TypeInput
        Dim sTF As String
        Dim dr As DataRowView

        nCount = 0

        ' Collection items are 1-based, hence the + 1.
        For nInputCount = 0 To mcolInputs.Count - 1
            Input = mcolInputs.Item(nInputCount + 1)

            ' A long probe lists every input except short-only ones, and a short probe lists every
            ' input except long-only ones. nCount grows only for listed inputs. With inputs [long,
            ' short, both] and a long probe, input 1 uses AIResults(0) and input 3 uses
            ' AIResults(1).
            If (moProbe.LongSig And Not Input.nSignal = enuAISignalType.enuShort) Or _
               (Not moProbe.LongSig And Not Input.nSignal = enuAISignalType.enuLong) Then

                sValue = ""
                ' Boolean results map 0 to False and 1 to True, and any other value leaves the
                ' cell empty. System-based results map 1 to Long, 2 to Short and 0 to No Signal,
                ' and any other value also leaves it empty. All remaining results show the raw
                ' value as text.
                If moProbe.AIResults(nCount).BoolOperator Then
                    If moProbe.AIResults(nCount).Value = 0 Then
                        sValue = "False"
                    ElseIf moProbe.AIResults(nCount).Value = 1 Then
                        sValue = "True"
                    End If
                Else
                    If moProbe.AIResults(nCount).SystemBased Then
                        If moProbe.AIResults(nCount).Value = 1 Then
                            sValue = "Long"
                        ElseIf moProbe.AIResults(nCount).Value = 2 Then
                            sValue = "Short"
                        ElseIf moProbe.AIResults(nCount).Value = 0 Then
                            sValue = "No Signal"
                        End If
                    Else
                        sValue = moProbe.AIResults(nCount).Value
                    End If
                End If

                dr = mdvNNInputs.AddNew
                dr("Number") = Input.nNumber
                dr("Input") = Input.sFormula
                dr("Symbol") = Input.sSymbol
                ' The timeframe offset is written relative to the current bar: 0 gives "Current",
                ' 3 gives "Current + 3" and -2 gives "Current - 2".
                sTF = "Current"

                If Input.nTimeframe > 0 Then
                    sTF &= " + " & Input.nTimeframe.ToString
                End If
                If Input.nTimeframe < 0 Then
                    sTF &= " - " & Math.Abs(Input.nTimeframe).ToString
                End If

                dr("Timeframe") = sTF
                dr("Dynamic") = Input.bDynamic
                dr("Result") = sValue

                ' Commits the new row into mdtNNInputs through the view.
                dr.EndEdit()

                nCount = nCount + 1
            End If
        Next

    End Sub


    Private Sub SetupTarget(ByVal nTargetType As CNeuralNetwork.enuTargetType, _
                            ByVal oStopNBar As CStopBase, _
                            ByVal oStopNPP As CStopBase)

        ' A target type not listed here leaves lblCalculation with the text it already had.
        Select Case nTargetType
            Case CNeuralNetwork.enuTargetType.enuProfit
                lblCalculation.Text = TL("Calculation: Profit per Trade")

            Case CNeuralNetwork.enuTargetType.enuAPR
                lblCalculation.Text = TL("Calculation: APR")

            Case CNeuralNetwork.enuTargetType.enuDirection
                lblCalculation.Text = TL("Calculation: Direction")

            Case CNeuralNetwork.enuTargetType.enuSignalToNoise
                lblCalculation.Text = TL("Calculation: Signal To Noise Ratio")

            Case CNeuralNetwork.enuTargetType.enuExcursion
                lblCalculation.Text = TL("Calculation: Excursion")

            Case CNeuralNetwork.enuTargetType.enuWildersRisk
                lblCalculation.Text = TL("Calculation: Wilders Risk")

            Case CNeuralNetwork.enuTargetType.enuRange
                lblCalculation.Text = TL("Calculation: Range")

            Case CNeuralNetwork.enuTargetType.enuNetRange
                lblCalculation.Text = TL("Calculation: Net Range")

            Case CNeuralNetwork.enuTargetType.enuRangeSignChanges
                lblCalculation.Text = TL("Calculation: Range Sign Changes")

            Case CNeuralNetwork.enuTargetType.enuDirectionChanges
                lblCalculation.Text = TL("Calculation: Direction Changes")

            Case CNeuralNetwork.enuTargetType.enuHurstExponent
                lblCalculation.Text = TL("Calculation: Hurst Exponent")

            Case CNeuralNetwork.enuTargetType.enuOmniLanguageFormula
                lblCalculation.Text = TL("Calculation: OmniLanguage Formula")

        End Select

        ' The N-bar stop takes precedence over the next-pivot-point stop. When neither is enabled,
        ' the target is the strategy's own exits and the info label is cleared.
        If oStopNBar.Enabled Then
            lblTarget.Text = TL("Target: N-bars")
            ' Parameter 0 of the N-bar stop is shown as the number of bars.
            lblTargetInfo.Text = TL("Number of bars: " & oStopNBar.ParameterValue(0).ToString)

        ElseIf oStopNPP.Enabled Then
            lblTarget.Text = TL("Target: Next Pivot Point")
            ' A term not listed here leaves lblTargetInfo with the text it already had.
            Select Case oStopNPP.Term
                Case enuTerm.enuTermShort
                    lblTargetInfo.Text = "Term: Short"

                Case enuTerm.enuTermMedium
                    lblTargetInfo.Text = "Term: Medium"

                Case enuTerm.enuTermLong
                    lblTargetInfo.Text = "Term: Long"

            End Select

        Else
            lblTarget.Text = TL("Target: Srategy's Exits")
            lblTargetInfo.Text = ""

        End If

    End Sub


    ''' <summary>
    ''' Sets the localized captions of the frames and the OK button through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        fraNNScore.Text = TL("Neural Network Score")
        fraInformation.Text = TL("Neural Network Information")
        cmdOK.Text = TL("&OK")

    End Sub


    Private Sub cmdOK_Click(ByVal sender As Object, _
                            ByVal e As EventArgs) _
                            Handles cmdOK.Click

        Dim sNativeStackTrace As String = String.Empty

        ' The When clause passes the exception pointers to FilterNativeException, which fills
        ' sNativeStackTrace. The exception is caught and logged, with that native stack appended,
        ' only when the filter returns True. Otherwise it propagates.
        Try
            Me.Close()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, True)
            Err.Clear()
        End Try

    End Sub


    Private Sub tdbInputs_OwnerDrawCell(ByVal sender As System.Object, _
                                        ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) _
                                        Handles tdbInputs.OwnerDrawCell

        Dim sNativeStackTrace As String = String.Empty

        Try
            ' The cell background is painted for every Result cell first. Handled is set only for
            ' "Long" and "Short", so any other text is left to the grid's own drawing.
            Dim oBrush As New SolidBrush(e.Style.BackColor)
            e.Graphics.FillRectangle(oBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)

            If e.Text = "Long" Then
                e.Handled = True
                ' Each icon is drawn 2 pixels in from the cell's top-left corner, at its natural
                ' size.
                e.Graphics.DrawImage(moLongImage, e.CellRect.Left + 2, e.CellRect.Top + 2)

            ElseIf e.Text = "Short" Then
                e.Handled = True
                e.Graphics.DrawImage(moShortImage, e.CellRect.Left + 2, e.CellRect.Top + 2)

            End If

            oBrush.Dispose()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackTrace)
            ' Errors raised while painting are logged the same way as in cmdOK_Click, with the
            ' native stack appended.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStackTrace, True)
            Err.Clear()
        End Try

    End Sub

End Class
