''' <summary>
''' Edits the advisor cutoff settings of a vote block: a fixed value typed into the text box, an
''' optimized value set up in the embedded ctlOptimization control, or a value taken from an AI
''' score. Initialize must run first. It checks the option that matches the stored cutoff type,
''' fills the text box, passes the optimization settings on and stores the delegate. While that
''' delegate is set, the control acts as a picker: clicking the options or the text box registers
''' "CutoffType" or "MinAdvisor" as finder parameters instead of editing values. ValidateInput
''' should pass before GetValues, because GetValues reads the text box with CInt.
''' </summary>
Friend Class ctlAdvisorFiltering

    Inherits EldeLin.ctlBase

#Region "Class Variables"

    ''' <summary>
    ''' Embedded control that holds the optimization settings. It is enabled only while the
    ''' Optimized option is checked, and Initialize, GetValues and ValidateInput pass their
    ''' optimization arguments through to it.
    ''' </summary>
    Private WithEvents ctlOptimization As ctlOptimizationMetrics = New ctlOptimizationMetrics

    'allows the object to notify the adder class of a parameter that needs a finder
    'parameter added to it.
    Friend mdelAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter

#End Region


#Region " Control Setup "

    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub InitializeNSComponents()

        ctlOptimization.SetControlSize(lblctlOptimization)

    End Sub

    Protected Overrides Sub TranslateForm()

        ' Labels and other Controls
        fraAdvisorCutoff.Text = EldeLin.modLocalize.TL("Advisor Cutoff")
        optFixed.Text = EldeLin.modLocalize.TL("Fixed:")
        optOptimize.Text = EldeLin.modLocalize.TL("Optimized")
        optAIScore.Text = EldeLin.modLocalize.TL("Use AI Score")

        ' Tool Tips
        ToolTip1.SetToolTip(optFixed, EldeLin.modLocalize.TL("The advisor cutoff is a fixed value."))
        ToolTip1.SetToolTip(optOptimize, EldeLin.modLocalize.TL("The advisor cutoff value is being optimized, using the specified method."))
        ToolTip1.SetToolTip(optAIScore, EldeLin.modLocalize.TL("The advisor cutoff value is set by an AI block, not the Vote block."))
        ToolTip1.SetToolTip(txtMinAdvisor, EldeLin.modLocalize.TL("Enter the advisor cutoff value. Signals with a lower value, are filtered out."))

    End Sub
#End Region

#Region " Control Functionality "

    ''' <summary>
    ''' Keeps the inputs in step with the selected option. The text box is usable only for Fixed and
    ''' the optimization control only for Optimized, so choosing AI Score disables both. This also
    ''' fires when Initialize sets Checked in code.
    ''' </summary>
    Private Sub CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFixed.CheckedChanged, optOptimize.CheckedChanged, optAIScore.CheckedChanged

        Dim strStackTrace As String = String.Empty

        Try

            txtMinAdvisor.Enabled = optFixed.Checked
            ctlOptimization.Enabled = optOptimize.Checked

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, True)
        End Try
    End Sub

    Private Sub opt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optFixed.Click, optOptimize.Click, optAIScore.Click

        Dim strStackTrace As String = String.Empty

        Try

            ' if mdeladdparam is nothing, then we are showing these controls as
            ' a probe and not an input
            If mdelAddParam Is Nothing Then
                ' Without a delegate, the clicked option becomes the only checked one. AI Score is
                ' checked only while it is enabled.
                optOptimize.Checked = (sender Is optOptimize)
                optFixed.Checked = (sender Is optFixed)
                optAIScore.Checked = (sender Is optAIScore AndAlso optAIScore.Enabled)
            Else
                ' The two calls differ only in the fifth argument, which is 2 when the AI Score
                ' option is enabled and 1 when it is not.
                If optAIScore.Enabled Then
                    mdelAddParam(New String() {Nothing, Nothing, "CutoffType"}, EldeLin.enuFieldType.enuFieldTypeLong, True, 0, 2, 1)
                Else
                    mdelAddParam(New String() {Nothing, Nothing, "CutoffType"}, EldeLin.enuFieldType.enuFieldTypeLong, True, 0, 1, 1)
                End If
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, True)
        End Try
    End Sub

    Private Sub txt_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMinAdvisor.KeyDown

        Dim strStackTrace As String = String.Empty

        Try

            ' In picker mode every key press is swallowed so the value cannot be typed over.
            ' Clicking the box registers it instead.
            If Not mdelAddParam Is Nothing Then
                e.SuppressKeyPress = True
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, True)
        End Try
    End Sub

    Private Sub txtMinAdvisor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinAdvisor.Click

        Dim strStackTrace As String = String.Empty

        Try

            If Not mdelAddParam Is Nothing Then
                ' Registers "MinAdvisor" with the arguments 0, 100 and 10. The 0 and 100 match the
                ' range that ValidateInput accepts.
                mdelAddParam(New String() {Nothing, Nothing, "MinAdvisor"}, EldeLin.enuFieldType.enuFieldTypeLong, False, 0, 100, 10)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStackTrace, True)
        End Try
    End Sub
#End Region

#Region "Class Interface Methods"

    Friend Sub Initialize(ByVal nMinAdvisor As Integer, _
            ByVal nCutoffType As CBlockAdvisorFiltering.enuCutoffType, _
            ByVal oStopNBar As EldeLin.CStopBase, _
            ByVal oStopNPP As EldeLin.CStopBase, _
            ByVal bReversingSignals As Boolean, _
            ByVal nOptimizeBy As EldeLin.enuCalculationType, _
            ByVal delAddparam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter)

        ' A cutoff type outside these three cases leaves every option as it was.
        Select Case nCutoffType
            Case CBlockAdvisorFiltering.enuCutoffType.enuOptimized
                optOptimize.Checked = True
            Case CBlockAdvisorFiltering.enuCutoffType.enuFixed
                optFixed.Checked = True
            Case CBlockAdvisorFiltering.enuCutoffType.enuAIScore
                optAIScore.Checked = True
        End Select

        ' AI Score stays enabled if any of the nine authorization flags on goSecurity is true.
        ' This runs after the Select Case, so an AI Score type can leave that option checked but
        ' disabled.
        optAIScore.Enabled = goSecurity.AuthorizedARM2Funds OrElse goSecurity.AuthorizedARM2Futures OrElse goSecurity.AuthorizedARM2Stocks _
            OrElse goSecurity.AuthorizedARM3Funds OrElse goSecurity.AuthorizedARM3Futures OrElse goSecurity.AuthorizedARM3Stocks _
            OrElse goSecurity.AuthorizedARM4Funds OrElse goSecurity.AuthorizedARM4Futures OrElse goSecurity.AuthorizedARM4Stocks
        txtMinAdvisor.Text = nMinAdvisor.ToString
        ' The delegate is stored only after the options are checked. Setting Checked in code
        ' raises CheckedChanged but not Click, so no parameters are registered during setup.
        mdelAddParam = delAddparam
        ctlOptimization.Initialize(oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy, delAddparam)

        ' The hand cursor signals that these inputs are clickable parameter pickers rather than
        ' editors.
        If Not mdelAddParam Is Nothing Then
            optOptimize.Cursor = Cursors.Hand
            optFixed.Cursor = Cursors.Hand
            optAIScore.Cursor = Cursors.Hand
            txtMinAdvisor.Cursor = Cursors.Hand
        End If

    End Sub

    Public Sub GetValues(ByRef nMinAdvisor As Integer, _
            ByRef nCutoffType As CBlockAdvisorFiltering.enuCutoffType, _
            ByVal oStopNBar As EldeLin.CStopBase, _
            ByVal oStopNPP As EldeLin.CStopBase, _
            ByRef bReversingSignals As Boolean, _
            ByRef nOptimizeBy As EldeLin.enuCalculationType)

        ' CInt throws on non-numeric text, so ValidateInput must pass first. CInt rounds to the
        ' nearest even number, so "12.5" gives 12 and "12.6" gives 13.
        nMinAdvisor = CInt(txtMinAdvisor.Text)

        ' AI Score takes priority over Fixed, and anything else, including no option checked, is
        ' reported as Optimized.
        If True = optAIScore.Checked Then
            nCutoffType = CBlockAdvisorFiltering.enuCutoffType.enuAIScore
        ElseIf True = optFixed.Checked Then
            nCutoffType = CBlockAdvisorFiltering.enuCutoffType.enuFixed
        Else
            nCutoffType = CBlockAdvisorFiltering.enuCutoffType.enuOptimized
        End If

        ctlOptimization.GetValues(oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy)

    End Sub

    Friend Function ValidateInput() As Boolean
        'return true if input validation passes, false otherwise
        Dim nMinAdvisor As Integer

        ' Each failed check shows a message and exits, which returns the default False.
        If Not IsNumeric(txtMinAdvisor.Text) Then
            MsgBox(EldeLin.modLocalize.TL("The advisor cutoff value needs to be a numeric value!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        nMinAdvisor = CInt(txtMinAdvisor.Text)
        ' The bounds are inclusive, so 0 and 100 pass and 101 fails.
        If nMinAdvisor < 0 Or nMinAdvisor > 100 Then
            MsgBox(EldeLin.modLocalize.TL("The advisor cutoff value needs to be between 0 and 100!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        'return final result
        Return ctlOptimization.ValidateInput

    End Function

#End Region

End Class
