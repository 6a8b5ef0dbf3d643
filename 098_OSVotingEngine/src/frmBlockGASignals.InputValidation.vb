' Checks the GA signal form's settings before training, reports the first bad field in a localized
' exclamation box titled BLOCK, and supports the form with a few helpers. CheckExistance asks moGA
' about existing KBs and sets the training button caption and reset button to match.
' cmdLoadInputs_Click gathers every non-VBA indicator from gcolAllIndicatorObjects and turns each
' into one measurement input and two boolean inputs. It adds them to ctlAIEditor1 through
' ConvertIndicatorsToTypeInputCopy, which builds default records, and
' ConvertBooleansToTypeInputCopy, which retypes those records as boolean.
Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports EldeLin.CPlottableBase
Imports EldeLin.CIndicatorBase
Imports OSUtility.modAITypes
Imports OSUtility.modGlobal
Imports OSGeneticAlgorithmSolver.CGeneticAlgorithm
Imports OSGeneticAlgorithmSolver.CGAGene
Imports OSUtility.modStatistics

Partial Friend Class frmBlockGASignals
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first failure after showing its message,
    ''' so the result stays False. It returns True only when every check passes. If
    ''' ctlAITarget1.ValidateInput fails, it returns False without showing any message here. nInput
    ''' and nNumFreqDomainInputs serve only as upper bounds for the 'Min Active Genes' value.
    ''' </summary>
    Private Function ValidateInput(ByVal nInput As Integer, ByVal nNumFreqDomainInputs As Integer) As Boolean
        Dim nVal As Integer

        'Initialize
        ValidateInput = False

        'Get the current ctlAITarget out and validate it
        If ctlAITarget1.ValidateInput() Then

            'Check the "Bars prior to" and Date
            If optCustomDate.Checked = True Then
                ' IsNumeric accepts decimals, and CInt then rounds them with banker's rounding, so
                ' "2.5" passes and becomes 2, while "-0.4" becomes 0 and is accepted.
                If Not IsNumeric(txtBarsPriorTo.Text) Then
                    'Not a valid bars prior value: inform user
                    MsgBox(TL("The 'Bars prior to' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                Else
                    'Check if number is a positive value
                    nVal = CInt(txtBarsPriorTo.Text)
                    ' Only negative values are rejected, so zero is accepted here.
                    If nVal < 0 Then
                        'No, inform user
                        MsgBox(TL("The 'Bars prior to' value needs to be a positive value."), MsgBoxStyle.Exclamation, BLOCK)
                        Exit Function
                    End If
                End If
                ' The date comes from a different control depending on mbWindows10: the
                ' txtLastDate text box when it is set, the tpLastDate control otherwise.
                If mbWindows10 Then
                    If Not IsDate(txtLastDate.Text) Then
                        'Not a valid date: inform user
                        MsgBox(TL("The 'date' value needs to be a valid date!"), MsgBoxStyle.Exclamation, BLOCK)
                        Exit Function
                    End If
                Else
                    If Not IsDate(tpLastDate.Text) Then
                        'Not a valid date: inform user
                        MsgBox(TL("The 'date' value needs to be a valid date!"), MsgBoxStyle.Exclamation, BLOCK)
                        Exit Function
                    End If
                End If
            End If

            'Check the Proft Per Trade
            If chkProfit.Checked = True Then
                If Not IsNumeric(txtProfit.Text) Then
                    'Not a valid numeric value
                    MsgBox(TL("The 'Proft per Trade' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
            End If

            'Hit Rate
            Dim nHitRate As Single
            If chkHitRate.Checked Then
                If Not IsNumeric(txtHitRate.Text) Then
                    'Not a valid numeric value
                    MsgBox(TL("The 'Hits' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
                ' nHitRate is reused below as a general Single scratch value for the uniqueness,
                ' mutation and consecutive-bars checks.
                nHitRate = CSng(txtHitRate.Text)
                If nHitRate < 0 Then
                    MsgBox(TL("The 'HitRate' value needs to be a positive value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
                ' The minimum profit is only required to be numeric, with no range check, and it
                ' is checked only when the hit rate option is enabled.
                If Not IsNumeric(txtMinProfit.Text) Then
                    'Not a valid numeric value
                    MsgBox(TL("The 'Min Profit for Hit Rate' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
            End If

            'Check the Hit Rate
            If chkAPR.Checked = True Then
                If Not IsNumeric(txtAPR.Text) Then
                    'Not a valid numeric value
                    MsgBox(TL("The 'Hit Rate' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
            End If

            ' nPercent and nValue are shared by the Min Hits and Max Hits checks; each check
            ' assigns its own value before reading it.
            Dim nPercent As Single
            Dim nValue As Integer
            If chkMinHits.Checked = True Then
                ' The percent sign is stripped before the numeric test, so both "15%" and "15"
                ' pass; whether the text contains "%" decides between the two rules below.
                If Not IsNumeric(txtMinHits.Text.Replace("%", "").Trim) Then
                    MsgBox(TL("The 'Min Hits' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
                ' As a percentage, any value above zero passes, for example "0.5%". As a plain
                ' count, CInt rounds first, so "0.4" passes IsNumeric but becomes 0 and fails the
                ' at-least-1 rule.
                If txtMinHits.Text.Contains("%") Then
                    nPercent = CSng(txtMinHits.Text.Replace("%", "").Trim)
                    If nPercent <= 0 Then
                        MsgBox(TL("The 'Min Hits' value needs to be a positive number!"), MsgBoxStyle.Exclamation, BLOCK)
                        Exit Function
                    End If
                Else
                    nValue = CInt(txtMinHits.Text)
                    If nValue < 1 Then
                        MsgBox(TL("The 'Min Hits' value needs to be at least 1!"), MsgBoxStyle.Exclamation, BLOCK)
                        Exit Function
                    End If
                End If
            End If

            If chkMaxHits.Checked Then
                If Not IsNumeric(txtMaxHits.Text.Replace("%", "").Trim) Then
                    MsgBox(TL("The 'Max Hits' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
                ' Follows the same percent-or-count rules as Min Hits above.
                If txtMaxHits.Text.Contains("%") Then
                    nPercent = CSng(txtMaxHits.Text.Replace("%", "").Trim)
                    If nPercent <= 0 Then
                        MsgBox(TL("The 'Max Hits' value needs to be a positive number!"), MsgBoxStyle.Exclamation, BLOCK)
                        Exit Function
                    End If
                Else
                    nValue = CInt(txtMaxHits.Text)
                    If nValue < 1 Then
                        MsgBox(TL("The 'Max Hits' value needs to be at least 1!"), MsgBoxStyle.Exclamation, BLOCK)
                        Exit Function
                    End If
                End If
            End If

            ' The comparison strips "%" from both sides but does not check that both use the same
            ' unit. Max "5%" against Min "10" compares 5 with 10 and fails, while Max "50%"
            ' against Min "10" passes. Equal values pass.
            If chkMinHits.Checked AndAlso chkMaxHits.Checked Then
                If CSng(txtMaxHits.Text.Replace("%", "")) < CSng(txtMinHits.Text.Replace("%", "")) Then
                    MsgBox(TL("'Max Hits' must be greater than 'Min Hits'!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
            End If

            If chkUniqueness.Checked Then
                If Not IsNumeric(txtUniqueness.Text) Then
                    MsgBox(TL("The 'Uniqueness' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                Else
                    ' Uniqueness accepts 0 through 100 inclusive, fractions included.
                    nHitRate = CSng(txtUniqueness.Text)
                    If nHitRate < 0 OrElse nHitRate > 100 Then
                        MsgBox(TL("The 'Uniqueness' value needs to be between 0 and 100!"), MsgBoxStyle.Exclamation, BLOCK)
                        Exit Function
                    End If
                End If
            End If

            'Min EC Enabled
            If chkMinEC.Checked = True Then
                If Not IsNumeric(txtMinEC.Text) Then
                    'Not a valid numeric value
                    MsgBox(TL("The 'Min EC' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
            End If

            'Check the min genes controls
            If Not IsNumeric(txtMinGenes.Text) Then
                'Not a valid numeric value
                MsgBox(TL("The 'Min Active Genes' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            ' 'Min Active Genes' is always checked, whatever the checkboxes say.
            ' chkFrequencyDomain picks the bound: nNumFreqDomainInputs when it is checked, nInput
            ' otherwise. With 8 inputs, 9 fails and 8 passes.
            nValue = CInt(txtMinGenes.Text)
            If chkFrequencyDomain.Checked = True Then
                'Test against number of freq. domain inputs
                If nValue > nNumFreqDomainInputs Then
                    'No, inform user
                    MsgBox(TL("The 'Min Active Genes' value cannot be greater than the number of genes specified!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
            Else
                'Test against number of inputs
                If nValue > nInput Then
                    'No, inform user
                    MsgBox(TL("The 'Min Active Genes' value cannot be greater than the number of genes specified!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
            End If
            ' A value of zero or less is rejected only when chkDontCare is checked; otherwise 0
            ' passes.
            If nValue <= 0 And chkDontCare.Checked Then
                'No, inform user
                MsgBox(TL("The 'Min Active Genes' value must be greater than zero!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            ' 'Max Active Genes' must be numeric even when chkMaxGenesEnabled is off; the
            ' comparison with the minimum runs only when it is on.
            If Not IsNumeric(txtMaxGenes.Text) Then
                'Not a valid numeric value
                MsgBox(TL("The 'Max Active Genes' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            If chkMaxGenesEnabled.Checked Then
                ' Equal minimum and maximum values pass; only a maximum below the minimum is
                ' rejected.
                If CInt(txtMaxGenes.Text) < CInt(txtMinGenes.Text) Then
                    'No, inform user
                    MsgBox(TL("The 'Max Active Genes' value cannot be less than the 'Min Active Genes' value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
            End If

            'Check the num rules
            If Not IsNumeric(txtNumRules.Text) Then
                'Not numeric
                MsgBox(TL("The 'Number of Rules' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            nValue = CInt(txtNumRules.Text)
            If nValue < 1 Then
                'No, inform user
                MsgBox(TL("The 'Number of Rules' value needs to be a positive value."), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If

            'Check the population size
            If Not IsNumeric(txtPopSize.Text) Then
                'Not numeric
                MsgBox(TL("The 'Population Size' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            nVal = CInt(txtPopSize.Text)
            If nVal < 1 Then
                'No, inform user
                MsgBox(TL("The 'Population Size' value needs to be a positive value."), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            ' The number of rules must be strictly below the population size. With a population of
            ' 10, 9 rules pass and 10 fail. Both values are parsed again from their text boxes.
            If CInt(txtNumRules.Text) >= CInt(txtPopSize.Text) Then
                'Not valid number
                MsgBox(TL("The 'Number of Rules' needs to be smaller than the 'Population Size'."), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If

            'Check the discretization
            If Not IsNumeric(txtDiscretization.Text) Then
                'Not numeric
                MsgBox(TL("The 'Discretization intervals' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            nVal = CInt(txtDiscretization.Text)
            ' At least 3 intervals are needed, so 3 passes and 2 fails.
            If nVal < 3 Then
                'No, inform user
                MsgBox(TL("The 'Discretization intervals' value needs to be greater than 2."), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If

            'Check the mutation rate
            If Not IsNumeric(txtMutation.Text) Then
                'Not numeric
                MsgBox(TL("The 'Mutation Rate' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If
            nHitRate = CSng(txtMutation.Text)
            ' The mutation rate is read as a percentage number from 0 to 100 inclusive, so 0.5
            ' means half a percent, not 50%.
            If nHitRate < 0 Or nHitRate > 100 Then
                'No, inform user
                MsgBox(TL("The 'Mutation Rate' value needs to be between 0% and 100%."), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If

            If chkCombineHits.Checked Then
                'Check the number of bars to look back for consecutive signals
                If Not IsNumeric(txtConsecutiveBars.Text) Then
                    MsgBox(TL("The 'Consecutive Bars' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                Else
                    'Check that the number consequtive bars is greater than 1
                    nHitRate = CSng(txtConsecutiveBars.Text)
                    ' Any value of 1 or more passes. Because the value is kept as a Single,
                    ' fractions such as 1.5 also pass.
                    If nHitRate < 1 Then
                        'No, inform user
                        MsgBox(TL("The 'Consecutive Bars' value must be greater than 1."), MsgBoxStyle.Exclamation, BLOCK)
                        Exit Function
                    End If
                End If
            End If

            'Check the num iterations
            If optMaxIter.Checked Then
                ' The iteration count is checked only when the max-iterations stop option is
                ' selected.
                If Not IsNumeric(txtIterations.Text) Then
                    'Not numeric
                    MsgBox(TL("The 'Convergence - Stops After' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                Else
                    nVal = CInt(txtIterations.Text)
                    If nVal < 1 Then
                        'No, inform user
                        MsgBox(TL("The 'Convergence - Stops After' value needs to be a positive value."), MsgBoxStyle.Exclamation, BLOCK)
                        Exit Function
                    End If
                End If
            End If

            'Check the reinitialize num iterations
            If Not IsNumeric(txtReInitialize.Text) Then
                'Not numeric
                MsgBox(TL("The 'Reinitialize population' value needs to be a numeric value!"), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            Else
                ' The reinitialize interval is checked regardless of any option, and it must be at
                ' least 1 after CInt rounding.
                nVal = CInt(txtReInitialize.Text)
                If nVal < 1 Then
                    'No, inform user
                    MsgBox(TL("The 'Reinitialize population' value needs to be a positive value."), MsgBoxStyle.Exclamation, BLOCK)
                    Exit Function
                End If
            End If

            'Max Inputs
            If Not IsNumeric(txtNumMaxInputs.Text) OrElse CInt(txtNumMaxInputs.Text) < 1 Then
                'Not numeric
                MsgBox(TL("The 'Max Inputs' value needs to be a positive value."), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If

            'Replacement Inputs
            If Not IsNumeric(txtNumInputReplacement.Text) OrElse CInt(txtNumInputReplacement.Text) < 1 Then
                'Not numeric
                MsgBox(TL("The 'Replace Lowest Inputs' value needs to be a positive value."), MsgBoxStyle.Exclamation, BLOCK)
                Exit Function
            End If

            ' Reaching this line means the Max Inputs and Replace Lowest Inputs checks above also
            ' passed. Their OrElse runs CInt only on text that is already numeric, so non-numeric
            ' text gets the message instead of a conversion error.
            ValidateInput = True
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Does nothing while moGA is Nothing. Otherwise it calls moGA.CheckKBs with mbLong, mbShort
    ''' and mbSamples and then reads those flags to set the captions.
    ''' </summary>
    Private Sub CheckExistance()
        If moGA IsNot Nothing Then
            moGA.CheckKBs(mbLong, mbShort, mbSamples)
            ' With neither mbLong nor mbShort set, the caption offers fresh training, and the
            ' reset button is hidden only if mbSamples is also False. If either flag is set, the
            ' caption offers to resume. Nothing here makes cmdReset visible again.
            If Not mbLong And Not mbShort Then
                chkRerun.Text = TL("Train GA")
                If mbSamples = False Then
                    cmdReset.Visible = False
                End If
            Else
                chkRerun.Text = TL("Resume training GA")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exposes mbReset read-only; the flag is set elsewhere in the class.
    ''' </summary>
    Public ReadOnly Property Reset() As Boolean
        Get
            Return mbReset
        End Get
    End Property

    ''' <summary>
    ''' Fills ctlAIEditor1 with inputs built from every indicator in gcolAllIndicatorObjects except
    ''' OSVBA.CVBAIndicator instances. Indicator inputs are added first and boolean inputs second,
    ''' with the same False, True arguments each time.
    ''' </summary>
    Private Sub cmdLoadInputs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLoadInputs.Click
        Dim sLastCalcOnKeyString As String = String.Empty

        Try

            'Obtain the indicators
            Dim oIndicators As List(Of String) = New List(Of String)
            Dim oBooleans As List(Of String) = New List(Of String)
            ' Each indicator gives one measurement formula and two boolean formulas. For a
            ' ShortNameParam of "X", the lists receive "X", then "X>SMA(X, 50)" and "C>X". The
            ' boolean list is therefore twice as long as the indicator list.
            For Each osIndicator As EldeLin.CIndicatorBase In gcolAllIndicatorObjects.Values
                If TypeOf osIndicator Is OSVBA.CVBAIndicator Then Continue For
                oIndicators.Add(osIndicator.ShortNameParam)
                oBooleans.Add(osIndicator.ShortNameParam & ">" & "SMA(" & osIndicator.ShortNameParam & ", 50)")
                oBooleans.Add("C>" & osIndicator.ShortNameParam)
            Next
            ' If no indicator qualifies, both conversions return Nothing, and that Nothing is
            ' passed to AddInputs unchanged.
            Dim x As TypeInputCopy() = ConvertIndicatorsToTypeInputCopy(oIndicators)

            'Get the indicators into the editor
            ctlAIEditor1.AddInputs(x, False, True)

            x = ConvertBooleansToTypeInputCopy(oBooleans)

            'Get the boolean operators into it
            ctlAIEditor1.AddInputs(x, False, True)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sLastCalcOnKeyString)
            ' The Catch runs only when FilterNativeException, given the native exception pointers,
            ' returns True; otherwise the exception propagates to the caller. The log entry
            ' appends sLastCalcOnKeyString, which starts empty in this method, after the stack
            ' trace.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sLastCalcOnKeyString, True)

        End Try

    End Sub

    ''' <summary>
    ''' Builds the same default records as ConvertIndicatorsToTypeInputCopy and then sets every
    ''' nType to enuBoolean, so both kinds of input share one set of defaults. An empty list gives
    ''' Nothing.
    ''' </summary>
    Public Function ConvertBooleansToTypeInputCopy(ByVal oIndicators As List(Of String)) As TypeInputCopy()
        Dim aTemp As TypeInputCopy() = ConvertIndicatorsToTypeInputCopy(oIndicators)
        If aTemp Is Nothing Then Return Nothing
        For i = 0 To aTemp.Length - 1
            aTemp(i).nType = enuAIMeasurementType.enuBoolean
        Next
        Return aTemp
    End Function

    ''' <summary>
    ''' Produces one record per formula string, in list order, with the string as sFormula and fixed
    ''' defaults everywhere else. An empty list returns Nothing rather than an empty array. A
    ''' Nothing list would fail at the Count call.
    ''' </summary>
    Public Function ConvertIndicatorsToTypeInputCopy(ByVal oIndicators As List(Of String)) As TypeInputCopy()
        If oIndicators.Count = 0 Then Return Nothing
        ' A VB array declaration takes the upper bound, so Count - 1 gives exactly Count slots;
        ' for 3 formulas the indexes are 0 to 2.
        Dim aTemp(oIndicators.Count - 1) As TypeInputCopy
        Dim nNext As Integer = 0
        For Each sIndicator In oIndicators
            aTemp(nNext) = New TypeInputCopy
            With aTemp(nNext)
                .sFormula = sIndicator
                .nType = enuAIMeasurementType.enuMeasurement
                .bRequired = False
                .nSignal = enuAISignalType.enuNone
                .sSymbol = ""
                .sCondition = ""
                .nTimeframe = 0
                .bDynamic = True
                .sProgID = ""
                ' afParameters is set to a zero-length array rather than Nothing, so code that
                ' reads its Length finds 0.
                .afParameters = New Single(-1) {}
                ' nIndexSystemMeas and nTolerance both start at -1, while nTimeframe and
                ' nFrequencyDomain start at 0.
                .nIndexSystemMeas = -1
                .nTolerance = -1
                .bFrequencyDomain = False
                .sFrequencyDomain = ""
                .nFrequencyDomain = 0
            End With
            nNext = nNext + 1
        Next
        Return aTemp
    End Function

End Class
