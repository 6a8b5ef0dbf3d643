' Edits the settings of a voting block: a lookback period in bars, one of five vote methods, a
' vote percentage, one of three conflict resolutions and a conflict percentage. Initialize loads
' these into the controls and stores a wording flag and an optional delegate. GetValues reads them
' back, turning the percentage text into fractions. GetValues converts the text without checks, so
' ValidateInput is the step that rejects non-numeric or out-of-range entries first. When a
' delegate is stored, clicks on the options and boxes call it with a parameter name and range
' instead of changing the values, and typing in the boxes is blocked.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.CStrategyBlockBase

''' <summary>
''' Control for CBlockVoting
''' </summary>
Friend Class ctlBlockVoting
    Inherits EldeLin.ctlBase

    ''' <summary>
    ''' Chooses between two wordings in TranslateForm: strategy wording built around the "Vote
    ''' Line", or generic wording built around the "Signal Line". It is set only by Initialize.
    ''' </summary>
    Private mbStrategyVoting As Boolean
    ''' <summary>
    ''' Parameter delegate passed to Initialize. When it is not Nothing, the control is in a mode
    ''' where clicks report parameters to the delegate and no longer edit values. Every handler
    ''' below branches on it.
    ''' </summary>
    Private mdelAddParam As DelegateAddStrategyFinderParameter

    ''' <summary>
    ''' Sets every caption and tooltip through the TL extension. The two branches keep the same
    ''' controls but change the wording and the name of the line that signals pass to, following
    ''' mbStrategyVoting.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        fraVotingTolerance.Text = "Voting Tolerance".TL()
        fraFilter.Text = "Voting Method".TL
        fraConflictResolution.Text = "Conflict Resolution".TL
        lblVotingTolerance.Text = "Lookback period:".TL
        lblBars.Text = "bars".TL
        ' The conflict label and the conflict and percent option captions are the same in both
        ' branches. Only the method and line wording differs.
        If mbStrategyVoting Then
            lblVotingMethod.Text = "Generate Vote Line signals using:".TL
            optBestAdvisorRating.Text = "B&est signal according to Advisor Rating".TL
            optBestRank.Text = "&Best signal according to Strategy Rank".TL
            optAny.Text = "&Majority of Longs (or Shorts)".TL
            optAll.Text = "&All strategies below Vote Line must fire Long (or Short)".TL
            optPercent.Text = "At &Least".TL
            lblPercent.Text = "% of All Strategies below the Vote Line must fire Long (or Short)".TL
            lblConflict.Text = "In the event of conflicting signals within the Lookback Period,".TL
            optIgnore.Text = "&Generate signals anyway (ignore the conflict)".TL
            optNeither.Text = "&Do not generate a signal".TL
            optAtLeast.Text = "A&t least".TL
            lblAtLeast.Text = "% of all signals below the Vote Line must fire Long (or Short) in the direction of the signal".TL
        Else
            lblVotingMethod.Text = "Generate signals using:".TL
            optBestAdvisorRating.Text = "B&est signal according to Score".TL
            optBestRank.Text = "&Best signal according to Rank".TL
            optAny.Text = "&Majority of Longs (or Shorts)".TL
            optAll.Text = "&All inputs below Signal Line must fire Long (or Short)".TL
            optPercent.Text = "At &Least".TL
            lblPercent.Text = "% of all inputs below the Signal Line must fire Long (or Short)".TL
            lblConflict.Text = "In the event of conflicting signals within the Lookback Period,".TL
            optIgnore.Text = "&Generate signals anyway (ignore the conflict)".TL
            optNeither.Text = "&Do not generate a signal".TL
            optAtLeast.Text = "A&t least".TL
            lblAtLeast.Text = "% of all signals below the Signal Line must fire Long (or Short) in the direction of the signal".TL
        End If
        ' Tooltips follow the same flag as the captions, so a control's caption and tooltip always
        ' come from the same wording set.
        If mbStrategyVoting Then
            ToolTip1.SetToolTip(optBestAdvisorRating, "Select signals based on the best advisor rating.".TL)
            ToolTip1.SetToolTip(optBestRank, "Select signals based on the best strategy.".TL)
            ToolTip1.SetToolTip(optAny, "A single signal is enough to pass to the voteline.".TL)
            ToolTip1.SetToolTip(optAll, "All need to fire, to pass to the voteline.".TL)
            ToolTip1.SetToolTip(optPercent, "The specified percentage of signals is required, to pass to the voteline.".TL)
            ToolTip1.SetToolTip(optIgnore, "If a conflict occurs between longs and shorts, ignore the conflict.".TL)
            ToolTip1.SetToolTip(optNeither, "If a conflict occurs between longs and shorts, the signal will still pass to the voteline.".TL)
            ToolTip1.SetToolTip(optAtLeast, "If a conflict occurs between longs and shorts, a signal will pass to the voteline if the specified percentage is met.".TL)
            ToolTip1.SetToolTip(txtVotingTolerance, "Enter the number of bars, in which period the signals are considered for the voteline.".TL)
            ToolTip1.SetToolTip(txtFilterPct, "Enter the percentage of signals required, to pass to the voteline.".TL)
            ToolTip1.SetToolTip(txtConflictPct, "Enter the percentage of signals required, to pass to the voteline.".TL)
        Else
            ToolTip1.SetToolTip(optBestAdvisorRating, "Select signals based on the best score.".TL)
            ToolTip1.SetToolTip(optBestRank, "Select signals based on the best system.".TL)
            ToolTip1.SetToolTip(optAny, "A single signal is enough to pass to the signal line.".TL)
            ToolTip1.SetToolTip(optAll, "All need to fire, to pass to the signal line.".TL)
            ToolTip1.SetToolTip(optPercent, "The specified percentage of signals is required, to pass to the signal line.".TL)
            ToolTip1.SetToolTip(optIgnore, "If a conflict occurs between longs and shorts, ignore the conflict.".TL)
            ToolTip1.SetToolTip(optNeither, "If a conflict occurs between longs and shorts, the signal will still pass to the signal line.".TL)
            ToolTip1.SetToolTip(optAtLeast, "If a conflict occurs between longs and shorts, a signal will pass to the signal line if the specified percentage is met.".TL)
            ToolTip1.SetToolTip(txtVotingTolerance, "Enter the number of bars, in which period the signals are considered for the signal line.".TL)
            ToolTip1.SetToolTip(txtFilterPct, "Enter the percentage of signals required, to pass to the signal line.".TL)
            ToolTip1.SetToolTip(txtConflictPct, "Enter the percentage of signals required, to pass to the signal line.".TL)
        End If
    End Sub

    ''' <summary>
    ''' Shared Click handler for the five vote-method options.
    ''' </summary>
    Private Sub optVotingMethod_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
            optAll.Click, optBestAdvisorRating.Click, optBestRank.Click, optPercent.Click, optAny.Click
        Dim strError As String = String.Empty
        Try
            '---------------------------------------------------------------------------------------------------------------------------------
            If mdelAddParam Is Nothing Then
                optBestAdvisorRating.Checked = (sender Is optBestAdvisorRating)
                optBestRank.Checked = (sender Is optBestRank)
                optAny.Checked = (sender Is optAny)
                optAll.Checked = (sender Is (optAll))
                optPercent.Checked = (sender Is optPercent)
            Else
                ' The range 0 to 4 in steps of 1 gives five values, one per vote-method option.
                ' The option's checked state is left as it was.
                mdelAddParam({Nothing, Nothing, "VoteMethod"}, enuFieldType.enuFieldTypeLong, True, 0, 4, 1)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Click handler for the three conflict-resolution options. It follows the same two-mode
    ''' pattern as the vote-method handler.
    ''' </summary>
    Private Sub optConflict_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
            optAtLeast.Click, optIgnore.Click, optNeither.Click
        Dim strError As String = String.Empty
        Try
            '---------------------------------------------------------------------------------------------------------------------------------
            If mdelAddParam Is Nothing Then
                optIgnore.Checked = (sender Is optIgnore)
                optNeither.Checked = (sender Is optNeither)
                optAtLeast.Checked = (sender Is (optAtLeast))
            Else
                ' The range 0 to 2 in steps of 1 gives three values, one per conflict option.
                mdelAddParam({Nothing, Nothing, "ConflictResolution"}, enuFieldType.enuFieldTypeLong, True, 0, 2, 1)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strError, True)
        End Try
    End Sub

    ''' <summary>
    ''' In delegate mode, key presses in the three boxes, and on the All option, are suppressed so
    ''' their values cannot be edited there. Without a delegate, keys pass through as normal.
    ''' </summary>
    Private Sub txt_KeyDown(ByVal sender As Object,
                            ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles txtConflictPct.KeyDown, txtFilterPct.KeyDown, txtVotingTolerance.KeyDown, optAll.KeyDown
        Dim strError As String = String.Empty
        Try
            '---------------------------------------------------------------------------------------------------------------------------------
            If mdelAddParam IsNot Nothing Then
                e.SuppressKeyPress = True
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking a box only matters in delegate mode. Its value is left untouched.
    ''' </summary>
    Private Sub txtVotingTolerance_Click(ByVal sender As Object,
                                         ByVal e As System.EventArgs) Handles txtVotingTolerance.Click
        Dim strError As String = String.Empty
        Try
            '---------------------------------------------------------------------------------------------------------------------------------
            If mdelAddParam IsNot Nothing Then
                ' The lookback is reported as a whole number from 0 to 10 in steps of 1.
                mdelAddParam({Nothing, Nothing, "Tolerance"}, enuFieldType.enuFieldTypeLong, False, 0, 10, 1)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strError, True)
        End Try
    End Sub

    Private Sub txtFilterPct_Click(ByVal sender As Object,
                                   ByVal e As System.EventArgs) Handles txtFilterPct.Click
        Dim strError As String = String.Empty
        Try
            '---------------------------------------------------------------------------------------------------------------------------------
            If mdelAddParam IsNot Nothing Then
                ' The range is on the 0-to-100 percent scale shown in the box, not on the 0-to-1
                ' fraction that GetValues returns. A step of 10 gives the values 0, 10, 20 and so
                ' on up to 100.
                mdelAddParam({Nothing, Nothing, "VotePct"}, enuFieldType.enuFieldTypeLong, False, 0, 100, 10)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strError, True)
        End Try
    End Sub

    Private Sub txtConflictPct_Click(ByVal sender As Object,
                                     ByVal e As System.EventArgs) Handles txtConflictPct.Click
        Dim strError As String = String.Empty
        Try
            '---------------------------------------------------------------------------------------------------------------------------------
            If mdelAddParam IsNot Nothing Then
                ' The conflict percentage is reported on the same 0-to-100 scale in steps of 10.
                mdelAddParam({Nothing, Nothing, "ConflictPct"}, enuFieldType.enuFieldTypeLong, False, 0, 100, 10)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strError, True)
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both on the option being unchecked and on the one being checked, so
    ''' this may run twice per switch. The result depends only on the current states, so the repeat
    ''' is harmless.
    ''' </summary>
    Private Sub FilterCheckedChanged(ByVal sender As Object,
                                     ByVal e As System.EventArgs) Handles optAll.CheckedChanged,
        optAny.CheckedChanged, optBestAdvisorRating.CheckedChanged, optBestRank.CheckedChanged,
        optPercent.CheckedChanged
        Dim strError As String = String.Empty
        Try
            '---------------------------------------------------------------------------------------------------------------------------------
            txtFilterPct.Enabled = optPercent.Checked
            ' Choosing All disables the whole conflict-resolution frame. Any other method enables
            ' it.
            fraConflictResolution.Enabled = (optAll.Checked = False)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strError, True)
        End Try
    End Sub

    Private Sub ConflictResolutionCheckedChanged(ByVal sender As Object,
                                                 ByVal e As System.EventArgs) Handles optAtLeast.CheckedChanged,
        optIgnore.CheckedChanged, optNeither.CheckedChanged
        Dim strError As String = String.Empty
        Try
            '---------------------------------------------------------------------------------------------------------------------------------
            txtConflictPct.Enabled = (optAtLeast.Checked)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the controls from the given values and then stores the flag and the delegate. Setting
    ''' an option's Checked raises CheckedChanged when its state changes. The enabled states of the
    ''' percentage boxes and the conflict frame therefore follow the loaded method and conflict
    ''' choice.
    ''' </summary>
    Public Sub Initialize(ByVal bStrategyVoting As Boolean,
                          ByVal bEnableBestScore As Boolean,
                          ByVal bARM2 As Boolean,
                          ByVal nVotingTolerance As Integer,
                          ByVal nVoteMethod As CBlockVoting.enuVoteMethod,
                          ByVal fVotePct As Single,
                          ByVal nConflictResolution As CBlockVoting.enuConflictResolution,
                          ByVal fConflictPct As Single,
                          ByVal delAddparam As DelegateAddStrategyFinderParameter)

        ' When bEnableBestScore is False, the best-score option is greyed out but can still be
        ' checked by the Select below.
        optBestAdvisorRating.Enabled = bEnableBestScore
        txtVotingTolerance.Text = nVotingTolerance.ToString
        ' Fractions are shown as percentages. For example, fVotePct 0.6 gives 100 * 0.6, which
        ' displays "60".
        txtFilterPct.Text = (100 * fVotePct).ToString
        txtConflictPct.Text = (100 * fConflictPct).ToString

        ' bARM2 hides the whole vote-method frame, but the method option is still checked below.
        ' GetValues still reports it.
        If bARM2 Then
            fraFilter.Visible = False
        End If

        ' A value that matches no Case leaves the options as they were.
        Select Case nVoteMethod
            Case CBlockVoting.enuVoteMethod.enuAny : optAny.Checked = True
            Case CBlockVoting.enuVoteMethod.enuAll : optAll.Checked = True
            Case CBlockVoting.enuVoteMethod.enuPercent : optPercent.Checked = True
            Case CBlockVoting.enuVoteMethod.enuBestRank : optBestRank.Checked = True
            Case CBlockVoting.enuVoteMethod.enuBestScore : optBestAdvisorRating.Checked = True
        End Select
        Select Case nConflictResolution
            Case CBlockVoting.enuConflictResolution.enuNoSignal : optNeither.Checked = True
            Case CBlockVoting.enuConflictResolution.enuPercent : optAtLeast.Checked = True
            Case CBlockVoting.enuConflictResolution.enuIgnore : optIgnore.Checked = True
        End Select

        ' The flag and delegate are stored only after the options have been checked. The Click
        ' handlers, the only ones that look at the delegate, are not raised by setting Checked in
        ' code.
        mbStrategyVoting = bStrategyVoting
        mdelAddParam = delAddparam
        ' The hand cursor marks the controls that report to the delegate when clicked.
        If mdelAddParam IsNot Nothing Then
            txtVotingTolerance.Cursor = Cursors.Hand
            txtConflictPct.Cursor = Cursors.Hand
            txtFilterPct.Cursor = Cursors.Hand
            optBestAdvisorRating.Cursor = Cursors.Hand
            optBestRank.Cursor = Cursors.Hand
            optAny.Cursor = Cursors.Hand
            optAll.Cursor = Cursors.Hand
            optPercent.Cursor = Cursors.Hand
            optIgnore.Cursor = Cursors.Hand
            optNeither.Cursor = Cursors.Hand
            optAtLeast.Cursor = Cursors.Hand
        End If
    End Sub

    ''' <summary>
    ''' Writes the control values to the ByRef arguments. Text is converted with CInt and CSng,
    ''' which throw on non-numeric text, so ValidateInput should have passed first.
    ''' </summary>
    Public Sub GetValues(ByRef nVotingTolerance As Integer,
                         ByRef nVoteMethod As CBlockVoting.enuVoteMethod,
                         ByRef fVotePct As Single,
                         ByRef nConflictResolution As CBlockVoting.enuConflictResolution,
                         ByRef fConflictPct As Single)

        nVotingTolerance = CInt(Me.txtVotingTolerance.Text)
        ' The percentage text is turned back into a fraction. For example, "60" becomes 60 / 100 =
        ' 0.6.
        fVotePct = CSng(txtFilterPct.Text) / 100
        fConflictPct = CSng(txtConflictPct.Text) / 100
        ' Select Case True takes the first option whose Checked is True. If none is checked,
        ' nVoteMethod keeps the value the caller passed in.
        Select Case True
            Case optAny.Checked : nVoteMethod = CBlockVoting.enuVoteMethod.enuAny
            Case optAll.Checked : nVoteMethod = CBlockVoting.enuVoteMethod.enuAll
            Case optPercent.Checked : nVoteMethod = CBlockVoting.enuVoteMethod.enuPercent
            Case optBestRank.Checked : nVoteMethod = CBlockVoting.enuVoteMethod.enuBestRank
            Case optBestAdvisorRating.Checked : nVoteMethod = CBlockVoting.enuVoteMethod.enuBestScore
        End Select
        ' nConflictResolution likewise keeps the caller's value when no conflict option is
        ' checked.
        Select Case True
            Case optIgnore.Checked : nConflictResolution = CBlockVoting.enuConflictResolution.enuIgnore
            Case optNeither.Checked : nConflictResolution = CBlockVoting.enuConflictResolution.enuNoSignal
            Case optAtLeast.Checked : nConflictResolution = CBlockVoting.enuConflictResolution.enuPercent
        End Select
    End Sub

    ''' <summary>
    ''' Checks the three boxes in a fixed order and shows a message for the first failure only. It
    ''' reaches Return True only when all checks pass. Every failure falls off the end of the
    ''' Function, which returns False.
    ''' </summary>
    Friend Function ValidateInput() As Boolean
        If Not IsNumeric(txtVotingTolerance.Text) Then
            MsgBox("The voting tolerance needs to be a numeric value!".TL, MsgBoxStyle.Exclamation)
        ElseIf CInt(txtVotingTolerance.Text) < 0 Then
            MsgBox("The voting tolerance cannot be negative!".TL, MsgBoxStyle.Exclamation)
        ElseIf Not IsNumeric(txtFilterPct.Text) Then
            MsgBox("The 'Minimum number of Signals' percentage needs to be a numeric value!".TL, MsgBoxStyle.Exclamation)
        Else
            Dim fPct As Single = CSng(txtFilterPct.Text) / 100
            ' The vote percentage must lie between 0 and 1 inclusive as a fraction. For example,
            ' "150" gives 1.5 and is rejected, while "0" and "100" pass.
            If fPct < 0 Or fPct > 1 Then
                MsgBox("The 'Mminimum number of Signals' percentage needs to be between 0% and 100%!".TL, MsgBoxStyle.Exclamation)
            ElseIf Not IsNumeric(txtConflictPct.Text) Then
                MsgBox("The 'conflict resolution' percentage needs to be a numeric value!".TL, MsgBoxStyle.Exclamation)
            Else
                fPct = CSng(txtConflictPct.Text) / 100
                ' The conflict percentage has a higher floor of 0.5. For example, "40" gives 0.4
                ' and is rejected, while "50" gives 0.5 and passes.
                If fPct < 0.5 Or fPct > 1 Then
                    MsgBox("The 'conflict resolution' percentage needs to be between 50% and 100%!".TL, MsgBoxStyle.Exclamation)
                Else
                    ' This is the only path that returns True, reached after all five checks have
                    ' passed.
                    Return True
                End If
            End If
        End If
    End Function

End Class
