' Edits commission and slippage settings for stocks, funds, options and futures in a Windows Forms
' user control. Initialize copies an ICommissions object into the text boxes, radio buttons and
' check boxes. The user edits them. ValidateInput checks each numeric text box and fills defaults
' into some empty ones, and GetValues then builds a new CCommissions from the controls.
' ValidateInput must come before GetValues, because GetValues converts text with CDbl and CInt
' without checking it. Check box events keep dependent inputs enabled through EnableUI, and every
' routine except EnableUI sends exceptions through the same filtered Catch that logs native
' exception details.
Imports System.Runtime.InteropServices
Imports EldeLin

Public Class ctlCommissions

    ''' <summary>
    ''' Any change to one of the three option check boxes re-evaluates all dependent controls
    ''' through EnableUI, not only those tied to the sender.
    ''' </summary>
    Private Sub CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMinPerTrade.CheckedChanged, chkMaxPerTrade.CheckedChanged, chkIncremental.CheckedChanged
        Dim strLastError As String = String.Empty

        Try

            EnableUI()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, strLastError)
            ' The When filter runs before the stack unwinds, so Marshal.GetExceptionPointers still
            ' sees the live exception. This handler runs only if FilterNativeException returns
            ' True; otherwise the exception passes on to the caller. Err.Number and
            ' Err.Description come from the VB Err object, which the Catch fills from ex.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strLastError, True)
        End Try
    End Sub

    Private Sub optStocksShare_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optStocksShare.CheckedChanged

        Dim strLastError As String = String.Empty

        Try
            ' Incremental commission is only offered when stock commission is charged per share.
            ' Switching to per trade also clears the check box. If it was checked, that raises its
            ' CheckedChanged, so EnableUI then disables the incremental inputs as well.
            chkIncremental.Enabled = optStocksShare.Checked
            If Not optStocksShare.Checked Then
                chkIncremental.Checked = False
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, strLastError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strLastError, True)
        End Try

    End Sub

    Private Sub Numeric_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtStockSlippage.KeyPress, txtStocks.KeyPress, txtMaxPerTrade.KeyPress, txtMinPerTrade.KeyPress, txtIncremental.KeyPress, txtIncrementalLimit.KeyPress, txtFutures.KeyPress, txtFutureSlippage.KeyPress, txtFunds.KeyPress, txtFundSlippage.KeyPress, txtOptionsPerTrade.KeyPress, txtOptionSlippage.KeyPress
        Dim strLastError As String = String.Empty

        Try
            ' Keys are filtered, not parsed. Digits, control keys such as Backspace, and any
            ' punctuation (including '.', ',' and '-') get through, while letters and spaces are
            ' swallowed by setting Handled. Pasted text does not pass through this check, and
            ' neither does a sequence like '1..2', so ValidateInput still has to test the content.
            If Not (Char.IsDigit(e.KeyChar) Or _
                                 Char.IsControl(e.KeyChar) Or _
                                 Char.IsPunctuation(e.KeyChar)) Then
                e.Handled = True
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, strLastError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strLastError, True)
        End Try
    End Sub

    ''' <summary>
    ''' The caller must pass an object: a Nothing argument throws on the first property read and
    ''' lands in the filtered Catch. Setting Checked raises CheckedChanged only when the value
    ''' actually changes, so the handlers above may or may not run during loading. That is why
    ''' EnableUI is called explicitly at the end.
    ''' </summary>
    Public Sub Initialize(ByVal oCommissions As ICommissions)
        Dim strLastError As String = String.Empty

        Try

            ' '0.####' keeps up to four decimals and drops trailing zeros; for example 0.005 shows
            ' as 0.005, 10 as 10 and 1.234567 as 1.2346.
            txtStocks.Text = Format(oCommissions.CommissionStocks, "0.####")
            ' When a stored type matches neither case, no radio button in the pair is set by this
            ' or any later Select Case, and the pair keeps its current state.
            Select Case oCommissions.CommissionTypeStocks
                Case enuCalculationMethod.enuCalculationMethodNet
                    optStocksDollar.Checked = True
                Case enuCalculationMethod.enuCalculationMethodPercent
                    optStocksPercent.Checked = True
            End Select
            ' The stock reference is set before chkIncremental is loaded, and the reference handler
            ' is run again after the stored flag, so a per-trade reference clears and disables
            ' chkIncremental whatever the stored flag says.
            Select Case oCommissions.CommissionReferenceStocks
                Case enuCommissionReference.enuShareContract
                    optStocksShare.Checked = True
                Case enuCommissionReference.enuTrade
                    optStocksTrade.Checked = True
            End Select
            chkIncremental.Checked = oCommissions.IncrementalCommissionEnabled
            optStocksShare_CheckedChanged(optStocksShare, EventArgs.Empty)
            Select Case oCommissions.IncrementalCommissionType
                Case enuCalculationMethod.enuCalculationMethodNet
                    optIncrementalDollar.Checked = True
                Case enuCalculationMethod.enuCalculationMethodPercent
                    optIncrementalPercent.Checked = True
            End Select
            ' The share limit uses plain ToString with no decimal format; GetValues reads it back
            ' with CInt.
            txtIncrementalLimit.Text = oCommissions.IncrementalCommissionLimit.ToString()
            chkMaxPerTrade.Checked = oCommissions.MaxCommissionEnabled
            txtMaxPerTrade.Text = Format(oCommissions.MaxCommission, "0.####")
            Select Case oCommissions.MaxCommissionType
                Case enuCalculationMethod.enuCalculationMethodNet
                    optMaxDollar.Checked = True
                Case enuCalculationMethod.enuCalculationMethodPercent
                    optMaxPercent.Checked = True
            End Select
            chkMinPerTrade.Checked = oCommissions.MinCommissionEnabled
            txtMinPerTrade.Text = Format(oCommissions.MinCommission, "0.####")
            txtIncremental.Text = Format(oCommissions.IncrementalCommission, "0.####")
            txtFunds.Text = Format(oCommissions.CommissionFunds, "0.####")
            Select Case oCommissions.CommissionTypeFunds
                Case enuCalculationMethod.enuCalculationMethodNet
                    optFundsDollar.Checked = True
                Case enuCalculationMethod.enuCalculationMethodPercent
                    optFundsPercent.Checked = True
            End Select
            txtOptionsPerContract.Text = Format(oCommissions.CommissionOptionsPerContract, "0.####")
            ' '#0.##' keeps at most two decimals, unlike the four used for the other values; for
            ' example 1.256 shows as 1.26 and 0.5 as 0.5. A stored value with more precision is
            ' rounded on screen, and it is saved rounded if GetValues runs afterwards.
            txtOptionsPerTrade.Text = Format(oCommissions.CommissionOptionsPerTrade, "#0.##")
            txtFutures.Text = Format(oCommissions.CommissionFutures, "0.####")
            Select Case oCommissions.CommissionTypeFutures
                Case enuCalculationMethod.enuCalculationMethodNet
                    optFuturesDollar.Checked = True
                Case enuCalculationMethod.enuCalculationMethodPercent
                    optFuturesPercent.Checked = True
            End Select
            Select Case oCommissions.CommissionReferenceFutures
                Case enuCommissionReference.enuShareContract
                    optFuturesContract.Checked = True
                Case enuCommissionReference.enuTrade
                    optFuturesTrade.Checked = True
            End Select

            txtStockSlippage.Text = Format(oCommissions.SlippageStocks, "0.####")
            Select Case oCommissions.SlippageTypeStocks
                Case enuCalculationMethod.enuCalculationMethodNet
                    optStockSlippageDollar.Checked = True
                Case enuCalculationMethod.enuCalculationMethodPercent
                    optStockSlippagePercent.Checked = True
            End Select
            txtFundSlippage.Text = Format(oCommissions.SlippageFunds, "0.####")
            Select Case oCommissions.SlippageTypeFunds
                Case enuCalculationMethod.enuCalculationMethodNet
                    optFundSlippageDollar.Checked = True
                Case enuCalculationMethod.enuCalculationMethodPercent
                    optFundSlippagePercent.Checked = True
            End Select
            txtOptionSlippage.Text = Format(oCommissions.SlippageOptions, "0.####")
            Select Case oCommissions.SlippageTypeOptions
                Case enuCalculationMethod.enuCalculationMethodNet
                    optOptionSlippageDollar.Checked = True
                Case enuCalculationMethod.enuCalculationMethodPercent
                    optOptionSlippagePercent.Checked = True
            End Select
            txtFutureSlippage.Text = Format(oCommissions.SlippageFutures, "0.####")
            Select Case oCommissions.SlippageTypeFutures
                Case enuCalculationMethod.enuCalculationMethodNet
                    optFutureSlippageDollar.Checked = True
                Case enuCalculationMethod.enuCalculationMethodPercent
                    optFutureSlippagePercent.Checked = True
            End Select

            ' Needed because the check box events fire only on a real change. If a stored flag
            ' equals a check box's current state, nothing else would bring the enabled state of
            ' its dependent inputs in line.
            EnableUI()


            tabCommissions.Visible = False

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, strLastError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strLastError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets captions and tooltips by passing each fixed text through TL. It changes no values or
    ''' checked states, so it can run before or after Initialize and can be called again to reapply
    ''' the texts.
    ''' </summary>
    Public Sub TranslateForm()
        Dim strLastError As String = String.Empty

        Try
            tabComm.Text = TL("Commissions")
            tabSlip.Text = TL("Slippage")

            'Labels
            lblStocks.Text = TL("Stocks:")
            optStocksDollar.Text = TL("$")
            optStocksPercent.Text = TL("% per")
            optStocksTrade.Text = TL("Trade")
            optStocksShare.Text = TL("Share")
            optIncrementalDollar.Text = TL("$")
            optIncrementalPercent.Text = TL("% per Share over")
            lblIncremental.Text = TL("Shares")
            optMaxDollar.Text = TL("$")
            optMaxPercent.Text = TL("% per Trade Max")
            lblMinPerTrade.Text = TL("$ per Trade Min")
            lblFunds.Text = TL("Funds:")
            optFundsDollar.Text = TL("$")
            optFundsPercent.Text = TL("% per Trade")
            lblOptions.Text = TL("Options:")
            lblFutures.Text = TL("Futures:")
            optFuturesDollar.Text = TL("$")
            optFuturesPercent.Text = TL("% per")
            optFuturesContract.Text = TL("Contract")
            optFuturesTrade.Text = TL("Trade")

            lblStocksComm.Text = TL("Stocks:")
            lblFundsComm.Text = TL("Funds:")
            lblOptionsComm.Text = TL("Options:")
            lblFuturesComm.Text = TL("Futures:")
            lblOptionPerContract.Text = TL("per Contract")
            lblOptionsPerTrade.Text = TL("per Trade  + ")

            'Tooltips
            'stocks
            ToolTip1.SetToolTip(txtStocks, TL("Commissions for stocks."))
            'funds
            ToolTip1.SetToolTip(txtFunds, TL("Commissions for funds."))
            'futures
            ToolTip1.SetToolTip(txtFutures, TL("Commissions for futures."))
            'options
            ToolTip1.SetToolTip(txtOptionsPerTrade, TL("Commissions for options per trade."))
            ' ToolTip1 holds one tooltip text per control, so a later SetToolTip call on the same
            ' control replaces the earlier text rather than adding a second one.
            ToolTip1.SetToolTip(txtOptionsPerContract, TL("Commissions for options per contract."))
            'add com
            ToolTip1.SetToolTip(txtIncremental, TL("Additional commission"))
            ToolTip1.SetToolTip(txtIncrementalLimit, TL("Additional commissions is charged for trades over ..."))
            'max com
            ToolTip1.SetToolTip(txtMaxPerTrade, TL("Enter the maximum commission."))
            'min com
            ToolTip1.SetToolTip(txtMinPerTrade, TL("Enter the minimum commission."))
            'opt
            ToolTip1.SetToolTip(optStocksDollar, TL("Commission is a net amount."))
            ToolTip1.SetToolTip(optStocksPercent, TL("Commissions is a percentage."))
            ToolTip1.SetToolTip(optStocksTrade, TL("Commission is specified per trade."))
            ToolTip1.SetToolTip(optStocksShare, TL("Commission is specified per share."))

            ToolTip1.SetToolTip(optIncrementalDollar, TL("Commission is a net amount."))
            ToolTip1.SetToolTip(optIncrementalPercent, TL("Commissions is a percentage."))

            ToolTip1.SetToolTip(optMaxDollar, TL("Maximum commissions is a net amount."))
            ToolTip1.SetToolTip(optMaxPercent, TL("Maximum commissions is a percentage."))

            ToolTip1.SetToolTip(optFundsDollar, TL("Commission is a net amount."))
            ToolTip1.SetToolTip(optFundsPercent, TL("Commissions is a percentage."))

            ToolTip1.SetToolTip(optFuturesDollar, TL("Commission is a net amount."))
            ToolTip1.SetToolTip(optFuturesPercent, TL("Commissions is a percentage."))
            ToolTip1.SetToolTip(optFuturesContract, TL("Commission is specified per contract."))
            ToolTip1.SetToolTip(optFuturesTrade, TL("Commission is specified per trade."))

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, strLastError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strLastError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the caller's reference with a new CCommissions before reading any control, so the
    ''' object passed in is not modified. If a conversion throws partway and the filtered Catch
    ''' handles it, the caller is left holding this partly filled object. Text is converted without
    ''' checks, so ValidateInput should have returned True first.
    ''' </summary>
    Public Sub GetValues(ByRef oCommissions As ICommissions)
        Dim strLastError As String = String.Empty

        Try

            oCommissions = New CCommissions

            oCommissions.CommissionStocks = CDbl(txtStocks.Text)
            ' Each radio pair is mapped with two separate Ifs. If neither button is checked, the
            ' property keeps whatever value the new CCommissions object gave it.
            If optStocksDollar.Checked Then
                oCommissions.CommissionTypeStocks = enuCalculationMethod.enuCalculationMethodNet
            End If
            If optStocksPercent.Checked Then
                oCommissions.CommissionTypeStocks = enuCalculationMethod.enuCalculationMethodPercent
            End If
            If optStocksShare.Checked Then
                oCommissions.CommissionReferenceStocks = enuCommissionReference.enuShareContract
            End If
            If optStocksTrade.Checked Then
                oCommissions.CommissionReferenceStocks = enuCommissionReference.enuTrade
            End If
            ' Values are read even from disabled inputs, so a section that is switched off still
            ' saves its last text. That is why ValidateInput first fills empty disabled boxes with
            ' defaults: blank text here would make CDbl throw.
            oCommissions.MaxCommission = CDbl(txtMaxPerTrade.Text)
            If optMaxDollar.Checked Then
                oCommissions.MaxCommissionType = enuCalculationMethod.enuCalculationMethodNet
            End If
            If optMaxPercent.Checked Then
                oCommissions.MaxCommissionType = enuCalculationMethod.enuCalculationMethodPercent
            End If
            oCommissions.MaxCommissionEnabled = chkMaxPerTrade.Checked

            oCommissions.MinCommission = CDbl(txtMinPerTrade.Text)
            oCommissions.MinCommissionEnabled = chkMinPerTrade.Checked

            oCommissions.IncrementalCommission = CDbl(txtIncremental.Text)
            If optIncrementalDollar.Checked Then
                oCommissions.IncrementalCommissionType = enuCalculationMethod.enuCalculationMethodNet
            End If
            If optIncrementalPercent.Checked Then
                oCommissions.IncrementalCommissionType = enuCalculationMethod.enuCalculationMethodPercent
            End If
            ' CInt rounds a fractional limit, which ValidateInput accepts because it checks with
            ' CSng. For example '500.4' becomes 500, and because CInt rounds halves to even, '2.5'
            ' becomes 2.
            oCommissions.IncrementalCommissionLimit = CInt(txtIncrementalLimit.Text)
            ' optStocksShare_CheckedChanged clears this check box whenever stocks are per trade,
            ' so in that case the flag is saved as False.
            oCommissions.IncrementalCommissionEnabled = chkIncremental.Checked

            oCommissions.CommissionFunds = CDbl(txtFunds.Text)
            If optFundsDollar.Checked Then
                oCommissions.CommissionTypeFunds = enuCalculationMethod.enuCalculationMethodNet
            End If
            If optFundsPercent.Checked Then
                oCommissions.CommissionTypeFunds = enuCalculationMethod.enuCalculationMethodPercent
            End If

            oCommissions.CommissionOptionsPerContract = CDbl(txtOptionsPerContract.Text)
            oCommissions.CommissionOptionsPerTrade = CDbl(txtOptionsPerTrade.Text)

            oCommissions.CommissionFutures = CDbl(txtFutures.Text)
            If optFuturesDollar.Checked Then
                oCommissions.CommissionTypeFutures = enuCalculationMethod.enuCalculationMethodNet
            End If
            If optFuturesPercent.Checked Then
                oCommissions.CommissionTypeFutures = enuCalculationMethod.enuCalculationMethodPercent
            End If
            ' Futures charged per contract use the same enuShareContract value that stocks use for
            ' per share.
            If optFuturesContract.Checked Then
                oCommissions.CommissionReferenceFutures = enuCommissionReference.enuShareContract
            End If
            If optFuturesTrade.Checked Then
                oCommissions.CommissionReferenceFutures = enuCommissionReference.enuTrade
            End If

            oCommissions.SlippageStocks = CDbl(txtStockSlippage.Text)
            If optStockSlippageDollar.Checked Then
                oCommissions.SlippageTypeStocks = enuCalculationMethod.enuCalculationMethodNet
            End If
            If optStockSlippagePercent.Checked Then
                oCommissions.SlippageTypeStocks = enuCalculationMethod.enuCalculationMethodPercent
            End If

            oCommissions.SlippageFunds = CDbl(txtFundSlippage.Text)
            If optFundSlippageDollar.Checked Then
                oCommissions.SlippageTypeFunds = enuCalculationMethod.enuCalculationMethodNet
            End If
            If optFundSlippagePercent.Checked Then
                oCommissions.SlippageTypeFunds = enuCalculationMethod.enuCalculationMethodPercent
            End If

            oCommissions.SlippageOptions = CDbl(txtOptionSlippage.Text)
            If optOptionSlippageDollar.Checked Then
                oCommissions.SlippageTypeOptions = enuCalculationMethod.enuCalculationMethodNet
            End If
            If optOptionSlippagePercent.Checked Then
                oCommissions.SlippageTypeOptions = enuCalculationMethod.enuCalculationMethodPercent
            End If

            oCommissions.SlippageFutures = CDbl(txtFutureSlippage.Text)
            If optFutureSlippageDollar.Checked Then
                oCommissions.SlippageTypeFutures = enuCalculationMethod.enuCalculationMethodNet
            End If
            If optFutureSlippagePercent.Checked Then
                oCommissions.SlippageTypeFutures = enuCalculationMethod.enuCalculationMethodPercent
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, strLastError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strLastError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the same thirteen text boxes that GetValues converts, in a fixed order, and stops at
    ''' the first bad one by showing a message box and returning False. As a side effect it writes
    ''' defaults into some empty boxes, so it can change the control's text even when a later check
    ''' fails.
    ''' </summary>
    Public Function ValidateInput() As Boolean
        Dim strLastError As String = String.Empty

        Try

            Dim cSpace As Char
            ' Trim removes only space characters, so a box holding just a tab counts as non-empty
            ' and then fails IsNumeric.
            cSpace = " "c
            ' OrElse skips the CSng conversion when IsNumeric is False, so non-numeric text fails
            ' here without throwing. Zero is accepted and '-1' is rejected.
            If Not IsNumeric(txtStocks.Text) OrElse CSng(txtStocks.Text) < 0 Then
                MsgBox(TL("The stocks commission value must be a non-negative numeric value."), MsgBoxStyle.Information, TL("Invalid Stocks Commission"))
                Return False
            End If
            ' An empty box gets a default only while its check box is off; for example a disabled
            ' incremental section with blank text becomes 0.005. If the feature is on, blank text
            ' is left to fail the numeric check below, so the user must enter a value.
            If Not chkIncremental.Checked And txtIncremental.Text.Trim(cSpace).Length = 0 Then
                txtIncremental.Text = "0.005"
            End If
            If Not IsNumeric(txtIncremental.Text) OrElse CSng(txtIncremental.Text) < 0 Then
                MsgBox(TL("The incremental commission value must be a non-negative numeric value."), MsgBoxStyle.Information, TL("Invalid Incremental Commission"))
                Return False
            End If
            ' This is the same pattern as the incremental box: the defaults of 500 shares here, 10
            ' for the maximum and 1 for the minimum keep GetValues' conversions from failing on
            ' blank disabled boxes.
            If Not chkIncremental.Checked And txtIncrementalLimit.Text.Trim(cSpace).Length = 0 Then
                txtIncrementalLimit.Text = "500"
            End If
            If Not IsNumeric(txtIncrementalLimit.Text) OrElse CSng(txtIncrementalLimit.Text) < 0 Then
                MsgBox(TL("The number of shares limit for the incremental commission must be a non-negative numeric value."), MsgBoxStyle.Information, TL("Invalid Incremental Commission Limit"))
                Return False
            End If
            If Not chkMaxPerTrade.Checked And txtMaxPerTrade.Text.Trim(cSpace).Length = 0 Then
                txtMaxPerTrade.Text = "10"
            End If
            If Not IsNumeric(txtMaxPerTrade.Text) OrElse CSng(txtMaxPerTrade.Text) < 0 Then
                MsgBox(TL("The maximum commission per trade value must be a non-negative numeric value."), MsgBoxStyle.Information, TL("Invalid Max Commission"))
                Return False
            End If
            If Not chkMinPerTrade.Checked And txtMinPerTrade.Text.Trim(cSpace).Length = 0 Then
                txtMinPerTrade.Text = "1"
            End If
            If Not IsNumeric(txtMinPerTrade.Text) OrElse CSng(txtMinPerTrade.Text) < 0 Then
                MsgBox(TL("The minimum commission per trade value must be a non-negative numeric value."), MsgBoxStyle.Information, TL("Invalid Min Commission"))
                Return False
            End If
            ' This box and the ones after it have no check box and no default, so a blank value
            ' fails the check and stops validation.
            If Not IsNumeric(txtFunds.Text) OrElse CSng(txtFunds.Text) < 0 Then
                MsgBox(TL("The funds commission value must be a non-negative numeric value."), MsgBoxStyle.Information, TL("Invalid Funds Commission"))
                Return False
            End If
            If Not IsNumeric(txtOptionsPerTrade.Text) OrElse CSng(txtOptionsPerTrade.Text) < 0 Then
                MsgBox(TL("The options commission per trade value must be a non-negative numeric value."), MsgBoxStyle.Information, TL("Invalid Options Commission"))
                Return False
            End If
            If Not IsNumeric(txtOptionsPerContract.Text) OrElse CSng(txtOptionsPerContract.Text) < 0 Then
                MsgBox(TL("The options commission per contract value must be a non-negative numeric value."), MsgBoxStyle.Information, TL("Invalid Options Commission"))
                Return False
            End If
            If Not IsNumeric(txtFutures.Text) OrElse CSng(txtFutures.Text) < 0 Then
                MsgBox(TL("The futures commission value must be a non-negative numeric value."), MsgBoxStyle.Information, TL("Invalid Futures Commission"))
                Return False
            End If
            'Slippage
            If Not IsNumeric(txtStockSlippage.Text) OrElse CSng(txtStockSlippage.Text) < 0 Then
                MsgBox(TL("The stocks slippage value must be a non-negative numeric value."), MsgBoxStyle.Information, TL("Invalid Stocks Slippage"))
                Return False
            End If
            If Not IsNumeric(txtFundSlippage.Text) OrElse CSng(txtFundSlippage.Text) < 0 Then
                MsgBox(TL("The funds slippage value must be a non-negative numeric value."), MsgBoxStyle.Information, TL("Invalid Funds Slippage"))
                Return False
            End If
            If Not IsNumeric(txtOptionSlippage.Text) OrElse CSng(txtOptionSlippage.Text) < 0 Then
                MsgBox(TL("The options slippage value must be a non-negative numeric value."), MsgBoxStyle.Information, TL("Invalid Options Slippage"))
                Return False
            End If
            If Not IsNumeric(txtFutureSlippage.Text) OrElse CSng(txtFutureSlippage.Text) < 0 Then
                MsgBox(TL("The futures slippage value must be a non-negative numeric value."), MsgBoxStyle.Information, TL("Invalid Futures Slippage"))
                Return False
            End If

            ' Reached only when all thirteen boxes hold non-negative numbers. Filling in a default
            ' alone never causes a False result.
            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, strLastError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strLastError, False)
        End Try
        ' Reached only after the filtered Catch has handled an exception, so an error during
        ' validation reads to the caller as invalid input.
        Return False
    End Function

    ''' <summary>
    ''' Ties each optional section's inputs to its check box. The incremental amount, its type and
    ''' the share limit follow chkIncremental; the maximum and its type follow chkMaxPerTrade; the
    ''' minimum follows chkMinPerTrade. Disabling only greys the inputs out, and their text and
    ''' choices stay in place for GetValues. There is no Catch here, so exceptions go to the calling
    ''' routine's filter.
    ''' </summary>
    Private Sub EnableUI()
        txtIncremental.Enabled = chkIncremental.Checked
        optIncrementalDollar.Enabled = chkIncremental.Checked
        optIncrementalPercent.Enabled = chkIncremental.Checked
        txtIncrementalLimit.Enabled = chkIncremental.Checked
        txtMaxPerTrade.Enabled = chkMaxPerTrade.Checked
        optMaxDollar.Enabled = chkMaxPerTrade.Checked
        optMaxPercent.Enabled = chkMaxPerTrade.Checked
        txtMinPerTrade.Enabled = chkMinPerTrade.Checked
    End Sub

End Class
