' Presents ranking and filtering settings for systems or strategies, loading them into option
' buttons, check boxes and text boxes and reading them back out. Initialize fills the controls and
' stores the voting flag and the delegate, GetValues rebuilds the values, and ValidateInput checks
' the text that GetValues converts. Behaviour depends on whether the delegate is set: without it,
' clicks change the controls directly; with it, the controls become click targets that call the
' delegate, and typing is blocked. TranslateForm picks "strategies" or "systems" wording from the
' stored voting flag.
Option Strict On
Option Explicit On
Imports EldeLin

Friend Class ctlBlockSystemRanking
    Inherits EldeLin.ctlBase

    ''' <summary>
    ''' Set by Initialize and read only by TranslateForm. Wording switches to "strategies" only if
    ''' TranslateForm runs after Initialize has stored True.
    ''' </summary>
    Private mbStrategyVoting As Boolean

    ''' <summary>
    ''' Call this before GetValues or ValidateInput so the controls hold real values. Passing
    ''' Nothing for delAddParam leaves the panel in direct-edit mode; a delegate switches the click
    ''' handlers to reporting parameters instead.
    ''' </summary>
    Friend Sub Initialize(ByVal bStrategyVoting As Boolean, _
                          ByVal nRankBy As CBlockSystemRanking.enuSystemRate, _
                          ByVal nFilterBy As CBlockSystemRanking.enuSystemFilter, _
                          ByVal fMinHitRate As Single, _
                          ByVal fMinAPR As Single, _
                          ByVal nMinSignals As Integer, _
                          ByVal bLimitSystems As Boolean, _
                          ByVal nMaxActive As Integer, _
                          ByVal delAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter)


        ' An unknown rank value falls back to Hit Rate, the same default GetValues uses when no
        ' option is checked.
        Select Case nRankBy
            Case CBlockSystemRanking.enuSystemRate.enuNone : optRankNone.Checked = True
            Case CBlockSystemRanking.enuSystemRate.enuAPR : optRankAPR.Checked = True
            Case CBlockSystemRanking.enuSystemRate.enuHitRate : optRankHitRate.Checked = True
            Case CBlockSystemRanking.enuSystemRate.enuNetProfit : optRankNetProfit.Checked = True
            Case CBlockSystemRanking.enuSystemRate.enuAvgPerTrade : optRankProfitPerTrade.Checked = True
            Case Else : optRankHitRate.Checked = True
        End Select

        ' nFilterBy is a bit mask, and each check box tests its own flag. For example, a mask of
        ' enuHitRate Or enuNumSignals checks the first and third boxes and leaves Minimum APR
        ' unchecked.
        chkMinHitRate.Checked = (nFilterBy And CBlockSystemRanking.enuSystemFilter.enuHitRate) <> 0
        chkMinAPR.Checked = (nFilterBy And CBlockSystemRanking.enuSystemFilter.enuAPR) <> 0
        chkMinNumSignals.Checked = (nFilterBy And CBlockSystemRanking.enuSystemFilter.enuNumSignals) <> 0
        ' Limiting the count is a separate Boolean, not a filter flag, so it never appears in
        ' nFilterBy.
        chkMaxNumSystems.Checked = bLimitSystems

        ' CInt rounds the Single to the nearest integer, with halves going to the even neighbour.
        ' So 12.5 shows as 12 and 13.5 as 14, and any fraction is lost when GetValues reads the
        ' box back.
        txtMinHitRate.Text = CInt(fMinHitRate).ToString
        txtMinAPR.Text = CInt(fMinAPR).ToString
        txtMinNumSignals.Text = nMinSignals.ToString
        txtMaxNumSystems.Text = nMaxActive.ToString

        ' Runs after all four check boxes are set so that each text box's Enabled state matches
        ' its box.
        Call UpdateEnabledState()

        mbStrategyVoting = bStrategyVoting

        mdelAddParam = delAddParam

        ' The hand cursor appears only in delegate mode, where clicking a control reports a
        ' parameter instead of editing it.
        If Not delAddParam Is Nothing Then

            txtMinHitRate.Cursor = Cursors.Hand
            txtMinAPR.Cursor = Cursors.Hand
            txtMinNumSignals.Cursor = Cursors.Hand
            txtMaxNumSystems.Cursor = Cursors.Hand

            chkMinHitRate.Cursor = Cursors.Hand
            chkMinAPR.Cursor = Cursors.Hand
            chkMinNumSignals.Cursor = Cursors.Hand
            chkMaxNumSystems.Cursor = Cursors.Hand

            optRankNone.Cursor = Cursors.Hand
            optRankAPR.Cursor = Cursors.Hand
            optRankHitRate.Cursor = Cursors.Hand
            optRankNetProfit.Cursor = Cursors.Hand
            optRankProfitPerTrade.Cursor = Cursors.Hand
        End If

    End Sub

    ''' <summary>
    ''' Inverse of Initialize. Call ValidateInput first: the text conversions below throw on
    ''' non-numeric or oversized text, and GetValues itself checks nothing.
    ''' </summary>
    Friend Sub GetValues(ByRef nRankBy As CBlockSystemRanking.enuSystemRate, _
                         ByRef nFilterBy As CBlockSystemRanking.enuSystemFilter, _
                         ByRef fMinHitRate As Single, _
                         ByRef fMinAPR As Single, _
                         ByRef nMinSignals As Integer, _
                         ByRef bLimitSystems As Boolean, _
                         ByRef nMaxActive As Integer)

        ' Select Case True takes the first checked option in this order. If none is checked, the
        ' result is Hit Rate.
        Select Case True
            Case optRankNone.Checked : nRankBy = CBlockSystemRanking.enuSystemRate.enuNone
            Case optRankAPR.Checked : nRankBy = CBlockSystemRanking.enuSystemRate.enuAPR
            Case optRankHitRate.Checked : nRankBy = CBlockSystemRanking.enuSystemRate.enuHitRate
            Case optRankNetProfit.Checked : nRankBy = CBlockSystemRanking.enuSystemRate.enuNetProfit
            Case optRankProfitPerTrade.Checked : nRankBy = CBlockSystemRanking.enuSystemRate.enuAvgPerTrade
            Case Else : nRankBy = CBlockSystemRanking.enuSystemRate.enuHitRate
        End Select

        ' The mask is rebuilt from zero, so flags passed in by the caller are discarded, not
        ' merged.
        nFilterBy = CBlockSystemRanking.enuSystemFilter.enuNone
        If chkMinHitRate.Checked Then nFilterBy = nFilterBy Or CBlockSystemRanking.enuSystemFilter.enuHitRate
        If chkMinAPR.Checked Then nFilterBy = nFilterBy Or CBlockSystemRanking.enuSystemFilter.enuAPR
        If chkMinNumSignals.Checked Then nFilterBy = nFilterBy Or CBlockSystemRanking.enuSystemFilter.enuNumSignals

        bLimitSystems = chkMaxNumSystems.Checked

        ' The text is converted to Integer and then widened to Single, so a value typed as "12.5"
        ' returns 12 and "13.5" returns 14. Values are read even when their check box is off.
        fMinHitRate = CType(txtMinHitRate.Text, Integer)
        fMinAPR = CType(txtMinAPR.Text, Integer)
        nMinSignals = CType(txtMinNumSignals.Text, Integer)
        nMaxActive = CType(txtMaxNumSystems.Text, Integer)

    End Sub

    ''' <summary>
    ''' Called by the base class to apply translated captions and tooltips through TL. Only the
    ''' maximum-count caption and the tooltips differ between the two modes.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        fraRankBy.Text = TL("Rank By")
        fraFilterBy.Text = TL("Filter By")
        optRankNone.Text = TL("&None")
        optRankHitRate.Text = TL("&Hit Rate")
        optRankAPR.Text = TL("&Annual Percentage Rate")
        optRankNetProfit.Text = TL("&Net Profit")
        optRankProfitPerTrade.Text = TL("Profit per &Trade")
        chkMinHitRate.Text = TL("Minimum Hit &Rate:")
        chkMinAPR.Text = TL("Minimum Annual &Percentage Rate:")
        chkMinNumSignals.Text = TL("Minimum Number of &Signals:")

        If mbStrategyVoting Then
            chkMaxNumSystems.Text = TL("&Maximum Number of Strategies:")
            ToolTip1.SetToolTip(optRankNone, TL("Do not rank the strategies."))
            ToolTip1.SetToolTip(optRankHitRate, TL("Rank the strategies by Hit Rate."))
            ToolTip1.SetToolTip(optRankAPR, TL("Rank the strategies by APR."))
            ToolTip1.SetToolTip(optRankNetProfit, TL("Rank the strategies by Net Profit."))
            ToolTip1.SetToolTip(optRankProfitPerTrade, TL("Rank the strategies by Profit per Trade."))
            ToolTip1.SetToolTip(chkMinHitRate, TL("Strategies with a lower Hit Rate are filtered out."))
            ToolTip1.SetToolTip(chkMinAPR, TL("Strategies with a lower APR are filtered out."))
            ToolTip1.SetToolTip(chkMinNumSignals, TL("Strategies with fewer number of signals during the backtest period are filtered out."))
            ToolTip1.SetToolTip(chkMaxNumSystems, TL("Limit the number of strategies passed."))
            ToolTip1.SetToolTip(txtMinHitRate, TL("Enter the minimum HitRate for a strategy to pass."))
            ToolTip1.SetToolTip(txtMinAPR, TL("Enter the minimum APR for a strategy to pass."))
            ToolTip1.SetToolTip(txtMinNumSignals, TL("Enter the minimum number of signals during the backtest period, for a strategy to pass."))
            ToolTip1.SetToolTip(txtMaxNumSystems, TL("Enter the maximum number of strategies to pass."))

        Else
            chkMaxNumSystems.Text = TL("&Maximum Number of Systems:")
            ToolTip1.SetToolTip(optRankNone, TL("Do not rank the systems."))
            ToolTip1.SetToolTip(optRankHitRate, TL("Rank the systems by Hit Rate."))
            ToolTip1.SetToolTip(optRankAPR, TL("Rank the systems by APR."))
            ToolTip1.SetToolTip(optRankNetProfit, TL("Rank the systems by Net Profit."))
            ToolTip1.SetToolTip(optRankProfitPerTrade, TL("Rank the systems by Profit per Trade."))
            ToolTip1.SetToolTip(chkMinHitRate, TL("Systems with a lower Hit Rate are filtered out."))
            ToolTip1.SetToolTip(chkMinAPR, TL("Systems with a lower APR are filtered out."))
            ToolTip1.SetToolTip(chkMinNumSignals, TL("Systems with fewer number of signals during the backtest period are filtered out."))
            ToolTip1.SetToolTip(chkMaxNumSystems, TL("Limit the number of systems passed."))
            ToolTip1.SetToolTip(txtMinHitRate, TL("Enter the minimum HitRate for a system to pass."))
            ToolTip1.SetToolTip(txtMinAPR, TL("Enter the minimum APR for a system to pass."))
            ToolTip1.SetToolTip(txtMinNumSignals, TL("Enter the minimum number of signals during the backtest period, for a system to pass."))
            ToolTip1.SetToolTip(txtMaxNumSystems, TL("Enter the maximum number of systems to pass."))
        End If

    End Sub



    ''' <summary>
    ''' Only ParentFormClosing reads or writes this.
    ''' </summary>
    Private mbClosing As Boolean

    ''' <summary>
    ''' Friend, so code outside this class can replace it after Initialize. The click and key
    ''' handlers check it on every event, so a change takes effect at once.
    ''' </summary>
    Friend mdelAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter

    ''' <summary>
    ''' One handler serves all four check boxes, told apart by sender. Exceptions are caught only
    ''' when FilterNativeException accepts them; any others pass to the caller.
    ''' </summary>
    Private Sub chkMinHitRate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMinAPR.Click, chkMinHitRate.Click, chkMinNumSignals.Click, chkMaxNumSystems.Click
        Dim sError As String = String.Empty

        Try
            ' Direct-edit mode: the handler itself inverts the clicked box's Checked state, then
            ' re-syncs which text boxes are enabled.
            If mdelAddParam Is Nothing Then
                DirectCast(sender, CheckBox).Checked = Not DirectCast(sender, CheckBox).Checked
                Call UpdateEnabledState()
                Exit Sub
            End If

            ' Delegate mode: the box's state is left alone and the delegate gets the matching
            ' Enable… parameter name as a Boolean field. Each call passes True and the numbers -1,
            ' 0, 1, the same for all four boxes.
            Select Case True
                Case sender Is chkMinHitRate : mdelAddParam(New String() {Nothing, Nothing, "EnableMinHitRate"}, EldeLin.enuFieldType.enuFieldTypeBoolean, True, -1, 0, 1)
                Case sender Is chkMinAPR : mdelAddParam(New String() {Nothing, Nothing, "EnableMinAPR"}, EldeLin.enuFieldType.enuFieldTypeBoolean, True, -1, 0, 1)
                Case sender Is chkMinNumSignals : mdelAddParam(New String() {Nothing, Nothing, "EnableMinSignals"}, EldeLin.enuFieldType.enuFieldTypeBoolean, True, -1, 0, 1)
                Case sender Is chkMaxNumSystems : mdelAddParam(New String() {Nothing, Nothing, "EnableMaxActiveSystem"}, EldeLin.enuFieldType.enuFieldTypeBoolean, True, -1, 0, 1)
            End Select

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            ' The text filled into sError while filtering is appended below the managed stack
            ' trace in the log entry.
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sError, True)
        End Try
    End Sub


    ''' <summary>
    ''' One handler serves all five ranking options. In direct-edit mode it sets Checked so that
    ''' exactly one option, the sender, stays selected.
    ''' </summary>
    Private Sub optRankNone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optRankProfitPerTrade.Click, optRankNetProfit.Click, optRankNone.Click, optRankAPR.Click, optRankHitRate.Click
        Dim sError As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then
                optRankAPR.Checked = sender Is optRankAPR
                optRankHitRate.Checked = sender Is optRankHitRate
                optRankNetProfit.Checked = sender Is optRankNetProfit
                optRankProfitPerTrade.Checked = sender Is optRankProfitPerTrade
                optRankNone.Checked = sender Is optRankNone
            Else
                ' Every option reports the same RateSystemsBy parameter as a Long field with True
                ' and 1, 5, 1. The choice of option is not passed, and the checked state is not
                ' changed.
                mdelAddParam(New String() {Nothing, Nothing, "RateSystemsBy"}, EldeLin.enuFieldType.enuFieldTypeLong, True, 1, 5, 1)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sError, True)
        End Try
    End Sub

    ''' <summary>
    ''' In delegate mode, keystrokes in the four value boxes are suppressed, so the text can't be
    ''' edited and the boxes serve only as click targets. In direct-edit mode typing works normally.
    ''' </summary>
    Private Sub txtMinHitRate_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMinNumSignals.KeyDown, txtMinHitRate.KeyDown, txtMinAPR.KeyDown, txtMaxNumSystems.KeyDown
        Dim sError As String = String.Empty

        Try
            If Not mdelAddParam Is Nothing Then e.SuppressKeyPress = True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sError, True)
        End Try
    End Sub

    ''' <summary>
    ''' In delegate mode, reports MinHitRate as a Long field with False and 0, 100, 10. In
    ''' direct-edit mode the click does nothing extra.
    ''' </summary>
    Private Sub txtMinHitRate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinHitRate.Click
        Dim sError As String = String.Empty

        Try
            If Not mdelAddParam Is Nothing Then
                mdelAddParam(New String() {Nothing, Nothing, "MinHitRate"}, EldeLin.enuFieldType.enuFieldTypeLong, False, 0, 100, 10)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the hit-rate box, reporting MinAPR with the same arguments (False, 0, 100,
    ''' 10).
    ''' </summary>
    Private Sub txtMinAPR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinAPR.Click
        Dim sError As String = String.Empty

        Try
            If Not mdelAddParam Is Nothing Then
                mdelAddParam(New String() {Nothing, Nothing, "MinAPR"}, EldeLin.enuFieldType.enuFieldTypeLong, False, 0, 100, 10)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, reporting MinSignals with False, 0, 100, 10.
    ''' </summary>
    Private Sub txtMinNumSignals_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinNumSignals.Click
        Dim sError As String = String.Empty

        Try
            If Not mdelAddParam Is Nothing Then
                mdelAddParam(New String() {Nothing, Nothing, "MinSignals"}, EldeLin.enuFieldType.enuFieldTypeLong, False, 0, 100, 10)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, but MaxActiveSystem is reported with the smaller numbers 0, 10, 1.
    ''' </summary>
    Private Sub txtMaxNumSystems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxNumSystems.Click
        Dim sError As String = String.Empty

        Try
            If Not mdelAddParam Is Nothing Then
                mdelAddParam(New String() {Nothing, Nothing, "MaxActiveSystem"}, EldeLin.enuFieldType.enuFieldTypeLong, False, 0, 10, 1)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sError)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Checks all four text boxes, whatever their check boxes say, in a fixed order. Each field
    ''' goes through numeric, then fits-Integer, then range. The first failure shows its message and
    ''' returns False, the function's default value; True is set only when every check passes.
    ''' </summary>
    Friend Function ValidateInput() As Boolean
        If Not IsNumeric(txtMinHitRate.Text) Then
            MsgBox(TL("The minimum HitRate needs to be a numeric value!"), MsgBoxStyle.Exclamation)
        ElseIf Not FitsInteger(txtMinHitRate.Text) OrElse (CInt(txtMinHitRate.Text) < 0 Or CInt(txtMinHitRate.Text) > 100) Then
            MsgBox(TL("The minimum HitRate value needs needs to be between 0 and 100!"), MsgBoxStyle.Exclamation)
        ElseIf Not IsNumeric(txtMinAPR.Text) Then
            MsgBox(TL("The minimum APR needs to be a numeric value!"), MsgBoxStyle.Exclamation)
        ElseIf Not FitsInteger(txtMinAPR.Text) Then
            MsgBox(TL("The minimum APR value is out of range!"), MsgBoxStyle.Exclamation)
        ElseIf CInt(txtMinAPR.Text) < 0 Then
            MsgBox(TL("The minimum APR value cannot be negative!"), MsgBoxStyle.Exclamation)
        ElseIf Not IsNumeric(txtMinNumSignals.Text) Then
            MsgBox(TL("The minimum Number of Signals needs to be a numeric value!"), MsgBoxStyle.Exclamation)
        ElseIf Not FitsInteger(txtMinNumSignals.Text) Then
            MsgBox(TL("The minimum Number of Signals value is out of range!"), MsgBoxStyle.Exclamation)
        ElseIf CInt(txtMinNumSignals.Text) < 0 Then
            MsgBox(TL("The inimum Number of Signals value cannot be negative!"), MsgBoxStyle.Exclamation)
        ElseIf Not IsNumeric(txtMaxNumSystems.Text) Then
            MsgBox(TL("The maximum Number of systems needs to be a numeric value!"), MsgBoxStyle.Exclamation)
        ElseIf Not FitsInteger(txtMaxNumSystems.Text) Then
            MsgBox(TL("The maximum Number of systems value is out of range!"), MsgBoxStyle.Exclamation)
        ElseIf CInt(txtMaxNumSystems.Text) <= 0 Then
            MsgBox(TL("The maximum Number of systems value needs to be positive!"), MsgBoxStyle.Exclamation)
        Else
            ValidateInput = True
        End If

    End Function

    ''' <summary>
    ''' Stores a flag for the containing form. Nothing in this class acts on it besides this getter
    ''' and setter.
    ''' </summary>
    Friend Property ParentFormClosing() As Boolean
        Get
            Return mbClosing
        End Get
        Set(ByVal bValue As Boolean)
            mbClosing = bValue
        End Set
    End Property

    ''' <summary>
    ''' Returns False only when the conversion overflows. Other conversion failures, such as
    ''' non-numeric text, still throw, which is why ValidateInput checks IsNumeric before calling
    ''' this.
    ''' </summary>
    Private Function FitsInteger(ByVal sText As String) As Boolean
        Try
            Dim nValue As Integer = CInt(sText)
            Return True
        Catch ex As OverflowException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each value box is enabled exactly when its check box is checked. This is called after
    ''' Initialize sets the boxes and after each direct-edit check box click.
    ''' </summary>
    Private Sub UpdateEnabledState()
        txtMinHitRate.Enabled = chkMinHitRate.Checked
        txtMinAPR.Enabled = chkMinAPR.Checked
        txtMinNumSignals.Enabled = chkMinNumSignals.Checked
        txtMaxNumSystems.Enabled = chkMaxNumSystems.Checked
    End Sub

End Class
