' A Windows Forms user control for editing how an AI block measures its training target and its
' fitness or target calculation, in GA mode or in non-GA mode as set by a flag. Initialize builds
' the combo lists and loads two stop objects and the scalar settings into the controls. GetValues
' writes the controls back into those same stop objects and into ByRef outputs; its CSng and CInt
' conversions throw on text that is not numeric, which is where ValidateInput's checks matter.
' Change events raise the Dirty and NeedSamples flags for the host to read. When a
' parameter-adding delegate is supplied, the control enters a picking mode: clicks report
' parameter names through the delegate, and typing and formula editing are blocked.
Imports EldeLin.CStrategyBlockBase

Friend Class ctlAITarget
    Inherits EldeLin.ctlBase

    ''' <summary>
    ''' True in GA mode. It adds the Equity Curve fitness item, keeps the recency-weighting and
    ''' penalty controls, and lets those controls count toward Dirty.
    ''' </summary>
    Private mbGA As Boolean
    ''' <summary>
    ''' Set by the change events and cleared only at the end of Initialize. Read through the Dirty
    ''' property.
    ''' </summary>
    Private mbDirty As Boolean
    ''' <summary>
    ''' Set by changes that affect samples: the target choice, bar count, term, formulas, or the
    ''' fitness choice outside GA mode. Read through NeedSamples.
    ''' </summary>
    Private mbNeedSamples As Boolean
    ''' <summary>
    ''' Outside GA mode this adds five more fitness items, and it makes ValidateInput require a
    ''' numeric target parameter.
    ''' </summary>
    Private mbExtraTargets As Boolean
    ''' <summary>
    ''' When not Nothing, the control is in picking mode. Mouse-ups and checkbox clicks report
    ''' parameters through this delegate, key presses are suppressed, and formula editing is
    ''' disabled.
    ''' </summary>
    Private mdelAddParam As DelegateAddStrategyFinderParameter
    ''' <summary>
    ''' The project and base script name used to save the formulas. Each script is named with this
    ''' base plus "Long" or "Short".
    ''' </summary>
    Private msProject As String
    Private msVBABaseName As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Localizes the fixed captions and tooltips through TL. The fitness items are localized in
    ''' Initialize instead, because the list depends on the GA flag.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        optTermLong.Text = EldeLin.modLocalize.TL("Long")
        optTermMedium.Text = EldeLin.modLocalize.TL("Medium")
        optTermShort.Text = EldeLin.modLocalize.TL("Short")
        lblTarget.Text = EldeLin.modLocalize.TL("Target:")
        lblNumbars.Text = EldeLin.modLocalize.TL("Number of Bars:")

        Me.ToolTip1.SetToolTip(Me.cmbTarget, EldeLin.modLocalize.TL("Select the target to use when training the neural network."))
        Me.ToolTip1.SetToolTip(Me.txtNumBars, EldeLin.modLocalize.TL("Enter the number of bars to calculate target over."))
        Me.ToolTip1.SetToolTip(Me.optTermShort, EldeLin.modLocalize.TL("Use short term next pivot points for target calculations."))
        Me.ToolTip1.SetToolTip(Me.optTermMedium, EldeLin.modLocalize.TL("Use medium term next pivot points for target calculations."))
        Me.ToolTip1.SetToolTip(Me.optTermLong, EldeLin.modLocalize.TL("Use long term next pivot points for target calculations."))
    End Sub

    ''' <summary>
    ''' Loads every setting into the controls, so it must run before GetValues or ValidateInput,
    ''' which read the lists and the mode fields it sets. Assigning selections and text here fires
    ''' the change handlers below.
    ''' </summary>
    Friend Sub Initialize(ByVal sProject As String, ByVal sVBABaseName As String, ByVal oStopNBar As EldeLin.CStopBase, ByVal oStopNPP As EldeLin.CStopBase, ByVal nTargetType As Integer, ByVal bGA As Boolean, ByVal bExtraTargets As Boolean, ByVal fParameter As Single, ByVal sVBATargetLong As String, ByVal sVBATargetShort As String, ByVal nMaxPositions As Integer, ByVal bRecencyWeighting As Boolean, ByVal fWeightingCoeff As Single, ByVal bPenaltyFunction As Boolean, ByVal fPenaltyMultiplier As Single, ByVal delAddParam As DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam
        msProject = sProject
        msVBABaseName = sVBABaseName
        mbGA = bGA
        mbExtraTargets = bExtraTargets

        ' These two captions are switched by mode but are not passed through TL.
        fraTarget.Text = CStr(IIf(mbGA, "Fitness Function", "Target Measurement"))
        lblPerformance.Text = CStr(IIf(mbGA, "Fitness:", "Calculation:"))

        ' Stacks the term panel exactly on the bar-count panel. cmbTarget_SelectedValueChanged
        ' shows at most one of them, so they can share one spot.
        panTerm.Location = New System.Drawing.Point(panNumberBars.Location.X, panNumberBars.Location.Y)

        ' Right-aligns the max-positions box with the long formula box on the same row, and puts
        ' its label 10 pixels to the left. For example, with the long box at X 100 and 200 wide
        ' and the max box 50 wide, the box goes to X 250; an 80-wide label then sits at X 160.
        txtMaxPositions.Location = New System.Drawing.Point(txtVBATargetLong.Location.X + txtVBATargetLong.Size.Width - txtMaxPositions.Size.Width, txtVBATargetLong.Location.Y)
        lblMaxPositions.Location = New System.Drawing.Point(txtMaxPositions.Location.X - lblMaxPositions.Size.Width - 10, txtMaxPositions.Location.Y)

        ' The order here fixes the indices used by nTargetType, ValidateInput and
        ' cmbFitness_SelectedIndexChanged. Indices 0 to 6 always exist, and 6 is the formula item.
        ' Index 7 is Equity Curve in GA mode, while outside GA mode with extra targets, 7 to 11
        ' run from Range to Hurst Exponent.
        cmbFitness.Items.Clear()
        cmbFitness.Items.Add(EldeLin.modLocalize.TL("Profit per Trade"))
        cmbFitness.Items.Add(EldeLin.modLocalize.TL("APR"))
        ' Index 2 reads Hit Rate in GA mode and Direction otherwise.
        cmbFitness.Items.Add(EldeLin.modLocalize.TL(CStr(IIf(mbGA, "Hit Rate", "Direction"))))
        cmbFitness.Items.Add(EldeLin.modLocalize.TL("Signal to Noise Ratio"))
        cmbFitness.Items.Add(EldeLin.modLocalize.TL("Profit vs. Excursion"))
        cmbFitness.Items.Add(EldeLin.modLocalize.TL("Signal vs. Wilders Risk"))
        cmbFitness.Items.Add(EldeLin.modLocalize.TL("OmniLanguage Formula"))
        If mbGA Then
            cmbFitness.Items.Add(EldeLin.modLocalize.TL("Equity Curve"))
        End If
        If (Not (mbGA) And bExtraTargets) Then
            cmbFitness.Items.Add(EldeLin.modLocalize.TL("Range"))
            cmbFitness.Items.Add(EldeLin.modLocalize.TL("Net Range"))
            cmbFitness.Items.Add(EldeLin.modLocalize.TL("Range Sign Changes"))
            cmbFitness.Items.Add(EldeLin.modLocalize.TL("Direction Changes"))
            cmbFitness.Items.Add(EldeLin.modLocalize.TL("Hurst Exponent"))
        End If

        ' Target indices are 0 for N-bars, 1 for the next pivot point and 2 for the strategy's
        ' exits. GetValues maps them back onto the Enabled flags of the two stops.
        cmbTarget.Items.Clear()
        cmbTarget.Items.Add(EldeLin.modLocalize.TL("N-bars"))
        cmbTarget.Items.Add(EldeLin.modLocalize.TL("Next Pivot Point"))

        cmbTarget.Items.Add(EldeLin.modLocalize.TL("Strategy's Exits"))

        ' Select Case True takes the first true case, so N-bars wins when both stops are enabled.
        ' With neither enabled, the strategy's exits are chosen.
        Select Case True
            Case oStopNBar.Enabled
                cmbTarget.SelectedIndex = 0
            Case oStopNPP.Enabled
                cmbTarget.SelectedIndex = 1
            Case Else
                cmbTarget.SelectedIndex = 2
        End Select

        ' The bar count is read from the first stop parameter only when the N-bar stop has one;
        ' otherwise the box keeps its designer text.
        If oStopNBar.NumParameters >= 1 Then
            txtNumBars.Text = CStr(oStopNBar.ParameterValue(0))
        End If

        ' A term other than these three leaves the option buttons as the designer set them.
        Select Case oStopNPP.Term
            Case EldeLin.enuTerm.enuTermShort
                optTermShort.Checked = True
            Case EldeLin.enuTerm.enuTermMedium
                optTermMedium.Checked = True
            Case EldeLin.enuTerm.enuTermLong
                optTermLong.Checked = True
        End Select

        ' nTargetType must be a valid index into the list just built. For example, 8 in GA mode,
        ' where the list has 8 items, throws ArgumentOutOfRangeException.
        cmbFitness.SelectedIndex = nTargetType
        txtParameter.Text = CStr(fParameter)
        ' This runs after the SelectedIndexChanged handler fired by the line above, so these
        ' indices decide the box's visibility on load.
        txtParameter.Visible = mbExtraTargets AndAlso (nTargetType = 6 Or nTargetType = 7 Or nTargetType = 10)

        txtVBATargetLong.Text = sVBATargetLong
        txtVBATargetShort.Text = sVBATargetShort

        txtMaxPositions.Text = nMaxPositions.ToString

        ' Outside GA mode the recency and penalty controls are hidden and the frame is shortened.
        If mbGA Then
            chkRecencyWeighting.Checked = bRecencyWeighting
            txtWeightingCoefficient.Text = fWeightingCoeff.ToString

            chkPenaltyFunction.Checked = bPenaltyFunction
            txtPenaltyMultiplier.Text = fPenaltyMultiplier.ToString
        Else
            chkRecencyWeighting.Visible = False
            txtWeightingCoefficient.Visible = False

            chkPenaltyFunction.Visible = False
            txtPenaltyMultiplier.Visible = False

            fraTarget.Height = 172
        End If

        If mbGA Then
            chkRecencyWeighting.Checked = bRecencyWeighting
            txtWeightingCoefficient.Text = fWeightingCoeff.ToString
        Else
            chkRecencyWeighting.Visible = False
            txtWeightingCoefficient.Visible = False

            ' Outside GA mode the frame ends at 172 less one checkbox height and a 4-pixel gap.
            ' For example, with a 17-pixel checkbox the final height is 151.
            fraTarget.Height -= chkRecencyWeighting.Height + 4
        End If

        ' Hand cursors mark the controls that report a parameter when clicked in picking mode.
        If Not (delAddParam Is Nothing) Then
            cmbFitness.Cursor = System.Windows.Forms.Cursors.Hand
            cmbTarget.Cursor = System.Windows.Forms.Cursors.Hand
            txtNumBars.Cursor = System.Windows.Forms.Cursors.Hand
            optTermLong.Cursor = System.Windows.Forms.Cursors.Hand
            optTermMedium.Cursor = System.Windows.Forms.Cursors.Hand
            optTermShort.Cursor = System.Windows.Forms.Cursors.Hand
            chkRecencyWeighting.Cursor = System.Windows.Forms.Cursors.Hand
            txtWeightingCoefficient.Cursor = System.Windows.Forms.Cursors.Hand
            chkPenaltyFunction.Cursor = System.Windows.Forms.Cursors.Hand
            txtPenaltyMultiplier.Cursor = System.Windows.Forms.Cursors.Hand
        End If

        ' Formulas can be edited only outside picking mode.
        cmdLongFormula.Enabled = delAddParam Is Nothing
        cmdShortFormula.Enabled = delAddParam Is Nothing
        txtVBATargetLong.Enabled = delAddParam Is Nothing
        txtVBATargetShort.Enabled = delAddParam Is Nothing

        ' Cleared last because the selection and text assignments above have already run the
        ' handlers that set these flags.
        mbDirty = False
        mbNeedSamples = False
    End Sub

    ''' <summary>
    ''' Writes the controls back. The two stops are changed in place through their properties, and
    ''' choosing the strategy's exits (index 2) leaves both stops disabled.
    ''' </summary>
    Friend Sub GetValues(ByRef oStopNBar As EldeLin.CStopBase, ByRef oStopNPP As EldeLin.CStopBase, ByRef nType As Integer, ByRef fParameter As Single, ByRef sVBATargetLong As String, ByRef sVBATargetShort As String, ByRef nMaxPositions As Integer, ByRef bRecencyWeighting As Boolean, ByRef fWeightingCoeff As Single, ByRef bPenaltyFunction As Boolean, ByRef fPenaltyMultiplier As Single)
        oStopNBar.Enabled = CBool(cmbTarget.SelectedIndex = 0)
        If oStopNBar.NumParameters >= 1 Then
            ' CSng throws on text in the bar-count box that is not numeric.
            oStopNBar.ParameterValue(0) = CSng(txtNumBars.Text)
        End If
        oStopNPP.Enabled = CBool(cmbTarget.SelectedIndex = 1)

        ' If no term option is checked, the stop keeps its current term.
        Select Case True
            Case optTermShort.Checked
                oStopNPP.Term = EldeLin.enuTerm.enuTermShort
            Case optTermMedium.Checked
                oStopNPP.Term = EldeLin.enuTerm.enuTermMedium
            Case optTermLong.Checked
                oStopNPP.Term = EldeLin.enuTerm.enuTermLong
        End Select

        ' The index is returned as is; what it means depends on the GA and extra-targets flags
        ' that built the list.
        nType = cmbFitness.SelectedIndex
        ' Converted even when the box is hidden, so the box must still hold a number. Initialize
        ' fills it from fParameter.
        fParameter = CSng(txtParameter.Text)

        sVBATargetLong = txtVBATargetLong.Text
        sVBATargetShort = txtVBATargetShort.Text

        ' CInt rounds half to even, so text such as 2.5 becomes 2.
        nMaxPositions = CInt(txtMaxPositions.Text.Trim)

        ' Outside GA mode the four GA outputs are left as the caller passed them.
        If mbGA Then
            bRecencyWeighting = chkRecencyWeighting.Checked
            fWeightingCoeff = CSng(txtWeightingCoefficient.Text)

            bPenaltyFunction = chkPenaltyFunction.Checked
            fPenaltyMultiplier = CSng(txtPenaltyMultiplier.Text)
        End If
    End Sub

    ''' <summary>
    ''' Runs the checks in order and stops at the first failure, showing one message box. The bar
    ''' count is always checked, the GA values only in GA mode, the formulas or max positions only
    ''' for fitness indices 6 and 7, and the target parameter whenever extra targets are on.
    ''' </summary>
    Friend Function ValidateInput() As Boolean
        Dim sError As String = EldeLin.modLocalize.TL("AI Block")

        ' OrElse keeps CInt from running on text that is not numeric. CInt rounds first, so 0.5
        ' becomes 0 and is rejected, while 0.6 becomes 1 and passes.
        If Not (IsNumeric(txtNumBars.Text)) OrElse CInt(txtNumBars.Text) < 1 Then
            MsgBox(EldeLin.modLocalize.TL("The 'Number of Bars' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, sError)
            Return False
        ElseIf CInt(txtNumBars.Text) < 1 Then
            MsgBox(EldeLin.modLocalize.TL("The 'Number of Bars' value needs to be positive!"), MsgBoxStyle.Exclamation, sError)
            Return False
        Else

            If mbGA Then

                ' The weighting coefficient must lie between 0 and 1 inclusive. The penalty
                ' multiplier must be numeric and not below 0, so 0 itself passes.
                If (Not (IsNumeric(txtWeightingCoefficient.Text)) OrElse (CSng(txtWeightingCoefficient.Text) < 0) OrElse (CSng(txtWeightingCoefficient.Text) > 1)) Then
                    MsgBox(EldeLin.modLocalize.TL("The 'Recency Weighting Coefficient' value needs to be a numeric value between 0 and 1!"), MsgBoxStyle.Exclamation, sError)
                    Return False

                ElseIf Not IsNumeric(txtPenaltyMultiplier.Text) OrElse CSng(txtPenaltyMultiplier.Text) < 0 Then
                    MsgBox(EldeLin.modLocalize.TL("The 'Penalty Function Multiplier' value needs to be a positive numeric value!"), MsgBoxStyle.Exclamation, sError)
                    Return False

                End If
            End If

            ' For the formula item both formulas are compiled, long first. A failing long formula
            ' ends the check before the short one is tried.
            If cmbFitness.SelectedIndex = 6 Then
                If Not ValidateVBAFormula(True) Then
                    Return False
                End If

                If Not ValidateVBAFormula(False) Then
                    Return False
                End If

            ElseIf cmbFitness.SelectedIndex = 7 Then
                ' Index 7 is Equity Curve in GA mode. A count of 0 or less is rejected.
                If Not IsNumeric(txtMaxPositions.Text) OrElse CInt(txtMaxPositions.Text) <= 0 Then
                    MsgBox(EldeLin.modLocalize.TL("The 'Max Positions' value needs to be a positive number!"), MsgBoxStyle.Exclamation, EldeLin.modLocalize.TL("AI"))
                    Return False
                End If
            End If
        End If

        ' Checked whenever extra targets are on, whether or not the parameter box is visible.
        If mbExtraTargets AndAlso Not IsNumeric(txtParameter.Text) Then
            MsgBox(EldeLin.modLocalize.TL("The 'Target Parameter' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, EldeLin.modLocalize.TL("AI"))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Saves one formula as a float-function script and compiles the strategies project. It returns
    ''' False after showing the compile errors, or True when the compile output is blank.
    ''' </summary>
    Private Function ValidateVBAFormula(ByVal bLong As Boolean) As Boolean
        Dim sTmp As String
        Dim sErrMsg As String
        Dim sEnd As String = CStr(IIf(bLong, "Long", "Short"))
        Dim sFormula As String
        Dim oErrors As OSVBA.CIDE.VBAErrorMsg()

        If bLong Then
            sFormula = txtVBATargetLong.Text
        Else
            sFormula = txtVBATargetShort.Text
        End If

        ' Saving first puts the current text into the project being compiled. For example, a
        ' formula of Close * 2 becomes the body Return Close * 2.
        OSVBA.CIDE.SaveScript(EldeLin.enumVBAScriptType.enuFloatFunc, msProject, msVBABaseName & sEnd, "Return " & sFormula, True)
        OSVBA.CIDE.GetInstance.Compile(EldeLin.enuVBACompileProject.enuCompileStrategies, msProject, False, False, False, True, Nothing, sTmp)

        ' Nothing or blank text in sTmp is taken as a clean compile.
        If Not sTmp Is Nothing AndAlso sTmp.Trim.Length > 0 Then
            ' On failure the error list is parsed from the text, the failed scripts are deleted
            ' from the project, and the list is turned into a string for the message.
            oErrors = OSVBA.CIDE.GetFailedFileVBAErrorMsg(sTmp)
            OSVBA.CIDE.DeleteFailedScripts(oErrors, EldeLin.enumVBAScriptType.enuFloatFunc, msProject)
            sErrMsg = OSVBA.CIDE.ConvertErrorMsgIntoString(oErrors, False, True, "AI")

            MsgBox(EldeLin.modLocalize.TL("The " & sEnd & " target has compiling errors: %1", New Object() {vbCrLf & sErrMsg & vbCrLf}), MsgBoxStyle.Exclamation, EldeLin.modLocalize.TL("Compile error"))
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Opens the formula builder on the current long or short text. On OK the text is copied back,
    ''' saved and compiled. Compile errors are only shown, so the box keeps the new text even when
    ''' it does not compile; Cancel changes nothing.
    ''' </summary>
    Private Sub EditFormula(ByVal bLong As Boolean)
        Dim oForm As OSVBA.frmFormulaBuilder
        Dim sTmp As String
        Dim sErrMsg As String
        Dim sEnd As String
        Dim oErrors As OSVBA.CIDE.VBAErrorMsg()

        oForm = New OSVBA.frmFormulaBuilder()

        sEnd = CStr(IIf(bLong, "Long", "Short"))

        oForm.Initialize(EldeLin.modLocalize.TL("Add " & sEnd & "Target Measurement"), Editor.Enums.UserType.Master)
        oForm.ShowSaveToLibraryButton = False

        oForm.ShowSymbolButton = False

        If bLong Then
            oForm.FormulaText = txtVBATargetLong.Text
        Else
            oForm.FormulaText = txtVBATargetShort.Text
        End If

        If oForm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            If bLong Then
                txtVBATargetLong.Text = oForm.FormulaText
                OSVBA.CIDE.SaveScript(EldeLin.enumVBAScriptType.enuFloatFunc, msProject, msVBABaseName & sEnd, "Return " & txtVBATargetLong.Text, True)
            Else
                txtVBATargetShort.Text = oForm.FormulaText
                OSVBA.CIDE.SaveScript(EldeLin.enumVBAScriptType.enuFloatFunc, msProject, msVBABaseName & sEnd, "Return " & txtVBATargetShort.Text, True)
            End If
            OSVBA.CIDE.GetInstance.Compile(EldeLin.enuVBACompileProject.enuCompileStrategies, msProject, False, False, False, True, Nothing, sTmp)

            If Not sTmp Is Nothing AndAlso sTmp.Trim.Length > 0 Then
                oErrors = OSVBA.CIDE.GetFailedFileVBAErrorMsg(sTmp)
                OSVBA.CIDE.DeleteFailedScripts(oErrors, EldeLin.enumVBAScriptType.enuFloatFunc, msProject)
                sErrMsg = OSVBA.CIDE.ConvertErrorMsgIntoString(oErrors, False, True, "AI")

                MsgBox(EldeLin.modLocalize.TL("The target has compiling errors: %1", New Object() {vbCrLf & sErrMsg & vbCrLf}), MsgBoxStyle.Exclamation, EldeLin.modLocalize.TL("Compile error"))
            End If
        End If

        ' Disposed after both OK and Cancel; an exception raised before this line skips it.
        oForm.Dispose()
    End Sub

    ''' <summary>
    ''' The GA-only controls and the fitness combo set only Dirty, and only in GA mode. Other
    ''' senders, the term options and formula boxes, set both flags. Outside GA mode, a fitness
    ''' change reaches NeedSamples through cmbFitness_SelectedIndexChanged instead.
    ''' </summary>
    Private Sub DirtyEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtWeightingCoefficient.TextChanged, chkRecencyWeighting.CheckedChanged, txtPenaltyMultiplier.TextChanged, cmbFitness.SelectedValueChanged, optTermShort.CheckedChanged, optTermMedium.CheckedChanged, optTermLong.CheckedChanged, chkPenaltyFunction.CheckedChanged, txtVBATargetLong.TextChanged, txtVBATargetShort.TextChanged
        Dim sProcName As String = "DirtyEvent"
        Dim sStackTrace As String = String.Empty

        Try

            If sender Is chkRecencyWeighting OrElse _
               sender Is txtWeightingCoefficient OrElse _
               sender Is chkPenaltyFunction OrElse _
               sender Is txtPenaltyMultiplier OrElse _
               sender Is cmbFitness Then

                If mbGA Then
                    mbDirty = True
                End If

                Exit Sub
            End If

            mbNeedSamples = True
            mbDirty = True
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' In picking mode, a click on either GA checkbox is undone and the checkbox is reported as a
    ''' parameter instead.
    ''' </summary>
    Private Sub GenericUIEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPenaltyFunction.Click, chkRecencyWeighting.Click
        Dim sProcName As String = "GenericUIEvent"
        Dim sStackTrace As String = String.Empty

        Try

            If mdelAddParam Is Nothing Then
                Exit Sub
            End If

            ' Click has already flipped Checked, so flipping it again restores the value shown
            ' before. CheckedChanged fires both times, which sets Dirty in GA mode.
            CType(sender, CheckBox).Checked = Not CType(sender, CheckBox).Checked

            Dim s As String() = Nothing

            ' Only the third element of the name array is filled.
            Select Case True
                Case sender Is chkPenaltyFunction : s = New String() {Nothing, Nothing, "Penalty"}
                Case sender Is chkRecencyWeighting : s = New String() {Nothing, Nothing, "Weighting"}
            End Select

            mdelAddParam.Invoke(s, EldeLin.enuFieldType.enuFieldTypeSingle, True, -1, 0, 1)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Any key in the bar-count box marks both flags, even a key that leaves the text unchanged. In
    ''' picking mode SuppressKeyPressEvent cancels KeyPress, so this handler does not run.
    ''' </summary>
    Private Sub txtNumBars_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtNumBars.KeyPress
        Dim sProcName As String = "txtNumBars_KeyPress"
        Dim sStackTrace As String = String.Empty

        Try
            mbNeedSamples = True
            mbDirty = True
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the bar-count panel for index 0 and the term panel for index 1; index 2 hides both.
    ''' Any target change also needs new samples.
    ''' </summary>
    Private Sub cmbTarget_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTarget.SelectedValueChanged
        Dim sProcName As String = "cmbTarget_SelectedValueChanged"
        Dim sStackTrace As String = String.Empty

        Try
            panNumberBars.Visible = CBool(cmbTarget.SelectedIndex = 0)
            panTerm.Visible = CBool(cmbTarget.SelectedIndex = 1)
            mbNeedSamples = True
            mbDirty = True

            If mdelAddParam Is Nothing Then
                Exit Sub
            End If

            ' In picking mode the z-order is changed so the visible panel draws above the combo,
            ' and its first field takes focus.
            cmbTarget.SendToBack()

            If panNumberBars.Visible Then
                panNumberBars.BringToFront()
                txtNumBars.Select()
            End If
            If panTerm.Visible Then
                panTerm.BringToFront()
                optTermMedium.Select()
            End If

            Me.Refresh()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Outside picking mode, shows the extra inputs for the chosen fitness item: the formula boxes
    ''' and buttons for index 6, max positions for index 7, and the target parameter for 7, 8 or 11
    ''' when extra targets are on. In picking mode it returns at once, so neither visibility nor the
    ''' flags change here.
    ''' </summary>
    Private Sub cmbFitness_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFitness.SelectedIndexChanged
        Dim sProcName As String = "cmbFitness_SelectedIndexChanged"
        Dim sStackTrace As String = String.Empty

        Try

            If Not (mdelAddParam Is Nothing) Then
                Exit Sub
            End If

            txtParameter.Visible = mbExtraTargets AndAlso (cmbFitness.SelectedIndex = 7 Or cmbFitness.SelectedIndex = 8 Or cmbFitness.SelectedIndex = 11)

            txtVBATargetLong.Visible = CBool(cmbFitness.SelectedIndex = 6)
            cmdLongFormula.Visible = CBool(cmbFitness.SelectedIndex = 6)
            txtVBATargetShort.Visible = CBool(cmbFitness.SelectedIndex = 6)
            cmdShortFormula.Visible = CBool(cmbFitness.SelectedIndex = 6)

            lblMaxPositions.Visible = cmbFitness.SelectedIndex = 7
            txtMaxPositions.Visible = cmbFitness.SelectedIndex = 7

            ' Only outside GA mode does the fitness choice change the samples.
            If Not mbGA Then
                mbNeedSamples = True
            End If

            mbDirty = True
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' EditFormula does its own compile reporting; this handler only adds the exception filter.
    ''' </summary>
    Private Sub cmdLongFormula_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdLongFormula.Click
        Dim sProcName As String = "cmdLongFormula_Click"
        Dim sStackTrace As String = String.Empty

        Try
            EditFormula(True)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    Private Sub cmdShortFormula_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdShortFormula.Click
        Dim sProcName As String = "cmdShortFormula_Click"
        Dim sStackTrace As String = String.Empty

        Try
            EditFormula(False)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub


    ''' <summary>
    ''' In picking mode, reports Target Calculation as a Long parameter. The numbers 0 and 6 match
    ''' the first and last index of the fitness items that exist in every mode.
    ''' </summary>
    Private Sub cmbFitness_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmbFitness.MouseUp
        Dim sProcName As String = "cmbFitness_MouseUp"
        Dim sStackTrace As String = String.Empty

        Try

            If mdelAddParam Is Nothing Then
                Exit Sub
            End If

            mdelAddParam.Invoke(New String() {Nothing, Nothing, "Target Calculation"}, EldeLin.enuFieldType.enuFieldTypeLong, True, 0, 6, 1)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports Target in the same way; here 0 and 2 match the first and last target index.
    ''' </summary>
    Private Sub cmbTarget_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmbTarget.MouseUp
        Dim sProcName As String = "cmbTarget_MouseUp"
        Dim sStackTrace As String = String.Empty

        Try

            If mdelAddParam Is Nothing Then
                Exit Sub
            End If

            mdelAddParam.Invoke(New String() {Nothing, Nothing, "Target"}, EldeLin.enuFieldType.enuFieldTypeLong, True, 0, 2, 1)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports the bar count as a Long parameter, with the flag False and zeros for the three
    ''' numbers.
    ''' </summary>
    Private Sub txtNumBars_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtNumBars.MouseUp
        Dim sProcName As String = "txtNumBars_MouseUp"
        Dim sStackTrace As String = String.Empty

        Try

            If mdelAddParam Is Nothing Then
                Exit Sub
            End If

            mdelAddParam.Invoke(New String() {Nothing, Nothing, "Target Number of Bars"}, EldeLin.enuFieldType.enuFieldTypeLong, False, 0, 0, 0)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports the penalty multiplier as a Single parameter, with the same False flag and zeros as
    ''' the bar count.
    ''' </summary>
    Private Sub txtPenaltyMultiplier_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtPenaltyMultiplier.MouseUp
        Dim sProcName As String = "txtPenaltyMultiplier_MouseUp"
        Dim sStackTrace As String = String.Empty

        Try

            If mdelAddParam Is Nothing Then
                Exit Sub
            End If

            mdelAddParam.Invoke(New String() {Nothing, Nothing, "Penalty Multiplier"}, EldeLin.enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports the weighting coefficient as a Single parameter, with the False flag and zeros.
    ''' </summary>
    Private Sub txtWeightingCoefficient_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtWeightingCoefficient.MouseUp
        Dim sProcName As String = "txtWeightingCoefficient_MouseUp"
        Dim sStackTrace As String = String.Empty

        Try

            If mdelAddParam Is Nothing Then
                Exit Sub
            End If

            mdelAddParam.Invoke(New String() {Nothing, Nothing, "Weighting Coefficient"}, EldeLin.enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' All three term options report the same Long parameter, Target NPP Term, so the term is
    ''' picked as one value rather than per option.
    ''' </summary>
    Private Sub optTerm_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optTermLong.MouseUp, optTermMedium.MouseUp, optTermShort.MouseUp
        Dim sProcName As String = "optTerm_MouseUp"
        Dim sStackTrace As String = String.Empty

        Try

            If mdelAddParam Is Nothing Then
                Exit Sub
            End If

            mdelAddParam.Invoke(New String() {Nothing, Nothing, "Target NPP Term"}, EldeLin.enuFieldType.enuFieldTypeLong, True, 0, 2, 1)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' In picking mode every text box rejects typing. SuppressKeyPress also cancels KeyPress, which
    ''' keeps txtNumBars_KeyPress from setting the flags.
    ''' </summary>
    Private Sub SuppressKeyPressEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtVBATargetShort.KeyDown, txtVBATargetLong.KeyDown, txtParameter.KeyDown, txtWeightingCoefficient.KeyDown, txtPenaltyMultiplier.KeyDown, txtNumBars.KeyDown
        Dim sProcName As String = "SuppressKeyPressEvent"
        Dim sStackTrace As String = String.Empty

        Try

            If mdelAddParam Is Nothing Then
                Exit Sub
            End If

            e.SuppressKeyPress = True
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Nothing in this control clears either flag except the end of Initialize, so they accumulate
    ''' every change made since loading.
    ''' </summary>
    ReadOnly Property Dirty() As Boolean
        Get
            Dirty = mbDirty
        End Get
    End Property

    ReadOnly Property NeedSamples() As Boolean
        Get
            NeedSamples = mbNeedSamples
        End Get
    End Property

End Class
