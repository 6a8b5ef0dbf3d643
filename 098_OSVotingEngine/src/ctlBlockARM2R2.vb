' Edits the knowledge-base lookup settings for stocks, futures and funds on three tabs. Each tab
' holds a canned-settings record whose nIndex picks one row of atKBLookup: row 0 holds custom
' values typed by the user and the higher rows are preset target accuracies. Initialize must be
' called first; it takes the caller's records, checks the radio buttons that match each nIndex
' (which loads the text boxes through the CheckedChanged handlers), enables tabs by authorization
' and data, and restores the last tab and commodity from the INI file. Choosing a radio button
' copies its row into the text boxes, while typing in a box switches to Custom and writes the
' boxes back into row 0; the shared mbSemaphore flag stops these two paths from triggering each
' other. The host then calls ValidateInput and GetValues, which saves the tab and commodity to the
' INI file and returns the edited records.
Imports EldeLin
Imports System.Runtime.InteropServices

Friend Class ctlBlockARM2R2
	Inherits EldeLin.ctlBase

	''' <summary>
	''' Path and unique ID passed to OSUtility.CIni; kept so GetValues opens the same INI store that
	''' Initialize read from.
	''' </summary>
	Private msPath As String
	Private msUniqueID As String
	''' <summary>
	''' Working copy of the settings given to Initialize and returned by GetValues; for stocks and
	''' funds nIndex 0 means Custom and 1 to 5 mean 75, 70, 65, 60 and 50 percent target accuracy.
	''' </summary>
	Private mtStocks As CBlockARM2R2.TypeCannedSettings
	''' <summary>
	''' One record per commodity; element 0 is always listed first in cmbCommodity and the rest
	''' alphabetically. Futures use nIndex 0 for Custom and 1 to 3 for 65, 60 and 55 percent.
	''' </summary>
	Private matFutures() As CBlockARM2R2.TypeCannedSettings
    Private mtFunds As CBlockARM2R2.TypeCannedSettings
    ''' <summary>
    ''' Re-entrancy guard shared by all handlers: set while code writes to text boxes or radio
    ''' buttons, so the TextChanged or CheckedChanged events this raises skip their own writes
    ''' instead of looping or overwriting the values being loaded.
    ''' </summary>
    Private mbSemaphore As Boolean

    ''' <summary>
    ''' Puts translated text from TL on each tab, frame, label and tooltip; the three tabs reuse the
    ''' same keys, so one translation covers all matching captions.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        tabStocks.Text = TL("Stocks")
        TabFutures.Text = TL("Futures")
        TabFunds.Text = TL("Funds")

        fraStocksCannedSettings.Text = TL("Canned Settings")
        lblStocksTargetAccuracy.Text = TL("Target Accuracy")
        lblStocksSignalsDay.Text = TL("Signals / Day")
        optStocksCustom.Text = TL("Custom")
        fraFuturesCannedSettings.Text = TL("Canned Settings")
        lblFuturesTargetAccuracy.Text = TL("Target Accuracy")
        lblFuturesSignalsDay.Text = TL("Signals / Day")
        optFuturesCustom.Text = TL("Custom")
        fraFundsCannedSettings.Text = TL("Canned Settings")
        lblFundsTargetAccuracy.Text = TL("Target Accuracy")
        lblFundsSignalsDay.Text = TL("Signals / Day")
        optFundsCustom.Text = TL("Custom")

        fraStocksLookup.Text = TL("Knowledge Base Lookup")
        lblStocksMinValues.Text = TL("Minimum Values:")
        lblStocksMinAdv.Text = TL("Advisor:")
        lblStocksMinHits.Text = TL("Hits:")
        lblStocksMinDev.Text = TL("Deviation:")
        lblStocksMinRewRisk.Text = TL("Reward - Risk:")

        fraFuturesLookup.Text = TL("Knowledge Base Lookup")
        lblFuturesMinValues.Text = TL("Minimum Values:")
        lblFuturesMinAdv.Text = TL("Advisor:")
        lblFuturesMinHits.Text = TL("Hits:")
        lblFuturesMinDev.Text = TL("Deviation:")
        lblFuturesMinRewRisk.Text = TL("Reward - Risk:")

        fraFundsLookup.Text = TL("Knowledge Base Lookup")
        lblFundsMinValues.Text = TL("Minimum Values:")
        lblFundsMinAdv.Text = TL("Advisor:")
        lblFundsMinHits.Text = TL("Hits:")
        lblFundsMinDev.Text = TL("Deviation:")
        lblFundsMinRewRisk.Text = TL("Reward - Risk:")

        lblCommodity.Text = TL("Commodity:")

        ToolTip1.SetToolTip(optStocks75, TL("Select the target accuracy."))
        ToolTip1.SetToolTip(optStocks70, TL("Select the target accuracy."))
        ToolTip1.SetToolTip(optStocks65, TL("Select the target accuracy."))
        ToolTip1.SetToolTip(optStocks60, TL("Select the target accuracy."))
        ToolTip1.SetToolTip(optStocks50, TL("Select the target accuracy."))
        ToolTip1.SetToolTip(optStocksCustom, TL("Enter custom values for the Knowledge Base lookup."))
        ToolTip1.SetToolTip(optFutures65, TL("Select the target accuracy."))
        ToolTip1.SetToolTip(optFutures60, TL("Select the target accuracy."))
        ToolTip1.SetToolTip(optFutures55, TL("Select the target accuracy."))
        ToolTip1.SetToolTip(optFuturesCustom, TL("Enter custom values for the Knowledge Base lookup."))
        ToolTip1.SetToolTip(optFunds75, TL("Select the target accuracy."))
        ToolTip1.SetToolTip(optFunds70, TL("Select the target accuracy."))
        ToolTip1.SetToolTip(optFunds65, TL("Select the target accuracy."))
        ToolTip1.SetToolTip(optFunds60, TL("Select the target accuracy."))
        ToolTip1.SetToolTip(optFunds50, TL("Select the target accuracy."))
        ToolTip1.SetToolTip(optFundsCustom, TL("Enter custom values for the Knowledge Base lookup."))
        ' The tooltips give the formula behind each minimum, for example hits being GHits plus
        ' LHits and advisor being GHits divided by that sum.
        ToolTip1.SetToolTip(txtStocksMinAdv, TL("Enter the minimum advisor (GHits/(GHits+LHits)) to consider a KB rule."))
        ToolTip1.SetToolTip(txtStocksMinHits, TL("Enter the minimum number of hits (GHits+LHits) to consider a KB rule."))
        ToolTip1.SetToolTip(txtStocksMinDev, TL("Enter the minimum deviation (GMean-GDevs) to consider a KB rule."))
        ToolTip1.SetToolTip(txtStocksMinRewRisk, TL("Enter the minimum value of reward minus risk (GMean-LMean) to consider a KB rule."))
        ToolTip1.SetToolTip(txtFuturesMinAdv, TL("Enter the minimum advisor (GHits/(GHits+LHits)) to consider a KB rule."))
        ToolTip1.SetToolTip(txtFuturesMinHits, TL("Enter the minimum number of hits (GHits+LHits) to consider a KB rule."))
        ToolTip1.SetToolTip(txtFuturesMinDev, TL("Enter the minimum deviation (GMean-GDevs) to consider a KB rule."))
        ToolTip1.SetToolTip(txtFuturesMinRewRisk, TL("Enter the minimum value of reward minus risk (GMean-LMean) to consider a KB rule."))
        ToolTip1.SetToolTip(txtFundsMinAdv, TL("Enter the minimum advisor (GHits/(GHits+LHits)) to consider a KB rule."))
        ToolTip1.SetToolTip(txtFundsMinHits, TL("Enter the minimum number of hits (GHits+LHits) to consider a KB rule."))
        ToolTip1.SetToolTip(txtFundsMinDev, TL("Enter the minimum deviation (GMean-GDevs) to consider a KB rule."))
        ToolTip1.SetToolTip(txtFundsMinRewRisk, TL("Enter the minimum value of reward minus risk (GMean-LMean) to consider a KB rule."))
        ToolTip1.SetToolTip(cmbCommodity, TL("Select the commodity to specificy the accuracy, and minimum values for."))
    End Sub

#Region "Stocks"
    ''' <summary>
    ''' Maps the checked stocks radio button to an atKBLookup row and, unless a text edit is in
    ''' progress, shows that row in the four text boxes. Switching between buttons raises the event
    ''' twice, once for the button losing its check and once for the one gaining it; only the second
    ''' gets past the first test.
    ''' </summary>
    Private Sub StocksCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optStocksCustom.CheckedChanged, optStocks50.CheckedChanged, optStocks60.CheckedChanged, optStocks65.CheckedChanged, optStocks70.CheckedChanged, optStocks75.CheckedChanged
        Dim sMethodName As String = ""

        Try
            If Not CType(sender, RadioButton).Checked Then Exit Sub

            ' Select Case True picks the first button whose Checked is True; for example checking
            ' optStocks65 sets nIndex to 3, so row 3 fills the boxes.
            Select Case True
                Case optStocksCustom.Checked
                    mtStocks.nIndex = 0
                Case optStocks50.Checked
                    mtStocks.nIndex = 5
                Case optStocks60.Checked
                    mtStocks.nIndex = 4
                Case optStocks65.Checked
                    mtStocks.nIndex = 3
                Case optStocks70.Checked
                    mtStocks.nIndex = 2
                Case optStocks75.Checked
                    mtStocks.nIndex = 1
            End Select

            ' When StocksTextChanged has checked Custom itself, the flag is already set and the
            ' boxes are left alone, so the user's typing is not replaced by the older row 0
            ' values.
            If Not mbSemaphore Then
                Try
                    ' Set before writing the boxes because each SetKBValue raises
                    ' StocksTextChanged, which would otherwise force Custom and copy the
                    ' half-loaded boxes into row 0.
                    mbSemaphore = True

                    SetKBValue(txtStocksMinAdv, mtStocks.atKBLookup(mtStocks.nIndex).nMinAdvisor)
                    SetKBValue(txtStocksMinHits, mtStocks.atKBLookup(mtStocks.nIndex).nMinHits)
                    SetKBValue(txtStocksMinDev, mtStocks.atKBLookup(mtStocks.nIndex).fMinDeviation)
                    SetKBValue(txtStocksMinRewRisk, mtStocks.atKBLookup(mtStocks.nIndex).fMinRewardRisk)

                Finally
                    ' Cleared in Finally so an exception while loading cannot leave every handler
                    ' permanently skipping its work.
                    mbSemaphore = False
                End Try
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMethodName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sMethodName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Any edit in a stocks box counts as a custom setting: the handler checks Custom and copies
    ''' all four boxes into row 0 of mtStocks. Checking Custom raises StocksCheckedChanged, which
    ''' records nIndex 0 but skips reloading the boxes because the flag is already set.
    ''' </summary>
    Private Sub StocksTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtStocksMinAdv.TextChanged, txtStocksMinHits.TextChanged, txtStocksMinDev.TextChanged, txtStocksMinRewRisk.TextChanged
        Dim sMethodName As String = ""

        Try
            If Not mbSemaphore Then
                Try
                    mbSemaphore = True

                    optStocksCustom.Checked = True
                    ' UpdateCustomValues takes mtStocks ByRef, so the new row is stored in the
                    ' settings passed; a blank or non-numeric box is stored as -999.
                    If optStocksCustom.Checked Then UpdateCustomValues(mtStocks, txtStocksMinAdv, txtStocksMinHits, txtStocksMinDev, txtStocksMinRewRisk)

                Finally
                    mbSemaphore = False
                End Try
            End If

            ' Runs outside the guard so the labels also follow text loaded by the CheckedChanged
            ' handlers; a label is greyed out while its box holds no number, such as when a -999
            ' value was shown as empty.
            lblStocksMinAdv.Enabled = IsNumeric(txtStocksMinAdv.Text)
            lblStocksMinHits.Enabled = IsNumeric(txtStocksMinHits.Text)
            lblStocksMinDev.Enabled = IsNumeric(txtStocksMinDev.Text)
            lblStocksMinRewRisk.Enabled = IsNumeric(txtStocksMinRewRisk.Text)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMethodName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sMethodName, True)
        End Try
    End Sub
#End Region

#Region "Futures"
    ''' <summary>
    ''' Shows the stored choice for the newly selected commodity. All four buttons are cleared first
    ''' so that the matching one goes from False to True and raises FuturesCheckedChanged, which
    ''' loads that commodity's row into the boxes; if that button were already checked for the
    ''' previous commodity, setting it True again would raise no event and the old values would
    ''' stay.
    ''' </summary>
    Private Sub cmbCommodity_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbCommodity.SelectedIndexChanged
        Dim sMethodName As String = ""
        Dim sName As String
        Dim nIndex As Integer

        Try
            sName = cmbCommodity.Text
            ' A name not found in matFutures gives index 0, so the first commodity's settings are
            ' shown.
            nIndex = GetCommodityIndex(sName)

            optFuturesCustom.Checked = False
            optFutures55.Checked = False
            optFutures60.Checked = False
            optFutures65.Checked = False

            ' Only nIndex values 0 to 3 have a button; for example nIndex 2 checks optFutures60.
            optFuturesCustom.Checked = (matFutures(nIndex).nIndex = 0)
            optFutures55.Checked = (matFutures(nIndex).nIndex = 3)
            optFutures60.Checked = (matFutures(nIndex).nIndex = 2)
            optFutures65.Checked = (matFutures(nIndex).nIndex = 1)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMethodName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sMethodName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Works like the stocks handler, but nIndex is stored on the commodity currently named in
    ''' cmbCommodity, with 1, 2 and 3 standing for 65, 60 and 55 percent. The clearing steps in
    ''' cmbCommodity_SelectedIndexChanged also raise this handler, but with Checked False, so they
    ''' exit at the first test.
    ''' </summary>
    Private Sub FuturesCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optFuturesCustom.CheckedChanged, optFutures55.CheckedChanged, optFutures60.CheckedChanged, optFutures65.CheckedChanged
        Dim sMethodName As String = ""

        Dim nIndex As Integer

        Try
            If Not CType(sender, RadioButton).Checked Then Exit Sub

            ' Looked up from the combo text on every event rather than cached, so the row belongs
            ' to whatever commodity is on screen at that moment.
            nIndex = GetCommodityIndex(cmbCommodity.Text)

            Select Case True
                Case optFuturesCustom.Checked
                    matFutures(nIndex).nIndex = 0
                Case optFutures55.Checked
                    matFutures(nIndex).nIndex = 3
                Case optFutures60.Checked
                    matFutures(nIndex).nIndex = 2
                Case optFutures65.Checked
                    matFutures(nIndex).nIndex = 1
            End Select

            If Not mbSemaphore Then
                Try
                    mbSemaphore = True

                    SetKBValue(txtFuturesMinAdv, matFutures(nIndex).atKBLookup(matFutures(nIndex).nIndex).nMinAdvisor)
                    SetKBValue(txtFuturesMinHits, matFutures(nIndex).atKBLookup(matFutures(nIndex).nIndex).nMinHits)
                    SetKBValue(txtFuturesMinDev, matFutures(nIndex).atKBLookup(matFutures(nIndex).nIndex).fMinDeviation)
                    SetKBValue(txtFuturesMinRewRisk, matFutures(nIndex).atKBLookup(matFutures(nIndex).nIndex).fMinRewardRisk)

                Finally
                    mbSemaphore = False
                End Try
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMethodName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sMethodName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Edits write row 0 of the commodity shown in cmbCommodity at the time of typing; that custom
    ''' row stays with that commodity when another one is selected later.
    ''' </summary>
    Private Sub FuturesTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtFuturesMinAdv.TextChanged, txtFuturesMinHits.TextChanged, txtFuturesMinDev.TextChanged, txtFuturesMinRewRisk.TextChanged
        Dim sMethodName As String = ""

        Try
            If Not mbSemaphore Then
                Try
                    mbSemaphore = True

                    optFuturesCustom.Checked = True
                    ' The array element is passed ByRef, so the new row is stored in that
                    ' commodity's record.
                    If optFuturesCustom.Checked Then UpdateCustomValues(matFutures(GetCommodityIndex(cmbCommodity.Text)), txtFuturesMinAdv, txtFuturesMinHits, txtFuturesMinDev, txtFuturesMinRewRisk)

                Finally
                    mbSemaphore = False
                End Try
            End If

            lblFuturesMinAdv.Enabled = IsNumeric(txtFuturesMinAdv.Text)
            lblFuturesMinHits.Enabled = IsNumeric(txtFuturesMinHits.Text)
            lblFuturesMinDev.Enabled = IsNumeric(txtFuturesMinDev.Text)
            lblFuturesMinRewRisk.Enabled = IsNumeric(txtFuturesMinRewRisk.Text)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMethodName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sMethodName, True)
        End Try
    End Sub
#End Region

#Region "Funds"
    ''' <summary>
    ''' Mirrors StocksCheckedChanged for funds, with the same mapping of buttons to rows: 75 to 1,
    ''' 70 to 2, 65 to 3, 60 to 4, 50 to 5 and Custom to 0.
    ''' </summary>
    Private Sub FundsCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles optFundsCustom.CheckedChanged, optFunds50.CheckedChanged, optFunds60.CheckedChanged, optFunds65.CheckedChanged, optFunds70.CheckedChanged, optFunds75.CheckedChanged
        Dim sMethodName As String = ""

        Try
            If Not CType(sender, RadioButton).Checked Then Exit Sub

            Select Case True
                Case optFundsCustom.Checked
                    mtFunds.nIndex = 0
                Case optFunds50.Checked
                    mtFunds.nIndex = 5
                Case optFunds60.Checked
                    mtFunds.nIndex = 4
                Case optFunds65.Checked
                    mtFunds.nIndex = 3
                Case optFunds70.Checked
                    mtFunds.nIndex = 2
                Case optFunds75.Checked
                    mtFunds.nIndex = 1
            End Select

            If Not mbSemaphore Then
                Try
                    mbSemaphore = True

                    SetKBValue(txtFundsMinAdv, mtFunds.atKBLookup(mtFunds.nIndex).nMinAdvisor)
                    SetKBValue(txtFundsMinHits, mtFunds.atKBLookup(mtFunds.nIndex).nMinHits)
                    SetKBValue(txtFundsMinDev, mtFunds.atKBLookup(mtFunds.nIndex).fMinDeviation)
                    SetKBValue(txtFundsMinRewRisk, mtFunds.atKBLookup(mtFunds.nIndex).fMinRewardRisk)

                Finally
                    mbSemaphore = False
                End Try
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMethodName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sMethodName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors StocksTextChanged for funds: any edit checks Custom and stores the four boxes in row
    ''' 0 of mtFunds.
    ''' </summary>
    Private Sub FundsTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtFundsMinAdv.TextChanged, txtFundsMinHits.TextChanged, txtFundsMinDev.TextChanged, txtFundsMinRewRisk.TextChanged
        Dim sMethodName As String = ""

        Try
            If Not mbSemaphore Then
                Try
                    mbSemaphore = True

                    optFundsCustom.Checked = True
                    If optFundsCustom.Checked Then UpdateCustomValues(mtFunds, txtFundsMinAdv, txtFundsMinHits, txtFundsMinDev, txtFundsMinRewRisk)

                Finally
                    mbSemaphore = False
                End Try
            End If

            lblFundsMinAdv.Enabled = IsNumeric(txtFundsMinAdv.Text)
            lblFundsMinHits.Enabled = IsNumeric(txtFundsMinHits.Text)
            lblFundsMinDev.Enabled = IsNumeric(txtFundsMinDev.Text)
            lblFundsMinRewRisk.Enabled = IsNumeric(txtFundsMinRewRisk.Text)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMethodName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sMethodName, True)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Must run before the control is used, because every handler reads the fields it fills. The
    ''' radio buttons are set before the tabs are enabled, and setting them raises the
    ''' CheckedChanged handlers that fill the text boxes. A tab is enabled only when goSecurity
    ''' authorizes it and its data exists: bAvailable for stocks and funds, at least one commodity
    ''' for futures.
    ''' </summary>
    Friend Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal tStocks As CBlockARM2R2.TypeCannedSettings, ByVal atFutures() As CBlockARM2R2.TypeCannedSettings, ByVal tFunds As CBlockARM2R2.TypeCannedSettings)
        Dim oIni As New OSUtility.CIni(sPath, sUniqueID)
        Dim nIndex As Integer


        msPath = sPath
        msUniqueID = sUniqueID
        mtStocks = tStocks
        matFutures = atFutures
        mtFunds = tFunds

        ' Futures need the INI object to restore the last commodity shown; stocks and funds have
        ' no such choice to restore.
        InitializeStocks()
        InitializeFutures(oIni)
        InitializeFunds()

        tabStocks.Enabled = goSecurity.AuthorizedARM2Stocks And mtStocks.bAvailable
        TabFutures.Enabled = goSecurity.AuthorizedARM2Futures And matFutures.Length > 0
        TabFunds.Enabled = goSecurity.AuthorizedARM2Funds And mtFunds.bAvailable

        ' The saved tab index is 0 for stocks, 1 for futures and 2 for funds, matching the
        ' fallback below; 0 is used when nothing was saved.
        nIndex = oIni.LoadData("General", "LastARM2R2TabDisplayed", 0)
        If tabSymbolType.TabPages(nIndex).Enabled Then
            tabSymbolType.SelectedIndex = nIndex
        Else
            ' Fallback when the saved tab is disabled: if stocks is usable the current selection
            ' is kept, otherwise futures is preferred over funds. For example a saved 2 with funds
            ' disabled and stocks enabled leaves the selection as it was; with all three disabled
            ' nothing changes.
            If Not tabStocks.Enabled Then
                If TabFutures.Enabled Then
                    tabSymbolType.SelectedIndex = 1
                ElseIf TabFunds.Enabled Then
                    tabSymbolType.SelectedIndex = 2
                End If
            End If
        End If

        ' Disposed here because the INI object is needed only for the two loads above.
        oIni.Dispose()
        oIni = Nothing
    End Sub

    ''' <summary>
    ''' Checks the button that matches mtStocks.nIndex and unchecks the rest; checking it raises
    ''' StocksCheckedChanged, which loads that row into the boxes. When stocks data is unavailable
    ''' the buttons keep their designer state.
    ''' </summary>
    Private Sub InitializeStocks()
        If mtStocks.bAvailable Then
            optStocksCustom.Checked = (mtStocks.nIndex = 0)
            optStocks50.Checked = (mtStocks.nIndex = 5)
            optStocks60.Checked = (mtStocks.nIndex = 4)
            optStocks65.Checked = (mtStocks.nIndex = 3)
            optStocks70.Checked = (mtStocks.nIndex = 2)
            optStocks75.Checked = (mtStocks.nIndex = 1)
        End If
    End Sub

    ''' <summary>
    ''' Same as InitializeStocks, for mtFunds and the funds buttons.
    ''' </summary>
    Private Sub InitializeFunds()
        If mtFunds.bAvailable Then
            optFundsCustom.Checked = (mtFunds.nIndex = 0)
            optFunds50.Checked = (mtFunds.nIndex = 5)
            optFunds60.Checked = (mtFunds.nIndex = 4)
            optFunds65.Checked = (mtFunds.nIndex = 3)
            optFunds70.Checked = (mtFunds.nIndex = 2)
            optFunds75.Checked = (mtFunds.nIndex = 1)
        End If
    End Sub

    ''' <summary>
    ''' Builds the commodity list with element 0 on top and the others sorted by name: for elements
    ''' named Z, C and A the list reads Z, A, C.
    ''' </summary>
    Private Sub InitializeFutures(ByVal oIni As OSUtility.CIni)
        Dim i As Integer


        If matFutures.Length > 0 Then
            cmbCommodity.Items.Clear()

            ' Sorted is switched off before the insert, otherwise element 0 would be placed
            ' alphabetically instead of at position 0.
            cmbCommodity.Sorted = True
            For i = 1 To matFutures.Length - 1
                cmbCommodity.Items.Add(matFutures(i).sName)
            Next i
            cmbCommodity.Sorted = False

            cmbCommodity.Items.Insert(0, matFutures(0).sName)
            ' Restores the last commodity by name, defaulting to element 0; when the text matches
            ' an item the combo selects it and SelectedIndexChanged loads that commodity's buttons
            ' and boxes.
            cmbCommodity.Text = oIni.LoadData("General", "LastARM2R2CommodityDisplayed", matFutures(0).sName)
        End If
    End Sub

    ''' <summary>
    ''' Saves the visible tab and commodity for the next Initialize, then hands the working copies
    ''' back through the ByRef parameters, including any custom row 0 values typed by the user. No
    ''' validation happens here; that is ValidateInput's job.
    ''' </summary>
    Friend Sub GetValues(ByRef tStocks As CBlockARM2R2.TypeCannedSettings, ByRef atFutures() As CBlockARM2R2.TypeCannedSettings, ByRef tFunds As CBlockARM2R2.TypeCannedSettings)
        Dim oIni As New OSUtility.CIni(msPath, msUniqueID)

        oIni.SaveData("General", "LastARM2R2TabDisplayed", tabSymbolType.SelectedIndex)
        oIni.SaveData("General", "LastARM2R2CommodityDisplayed", cmbCommodity.Text)
        oIni.Dispose()
        oIni = Nothing

        tStocks = mtStocks
        atFutures = matFutures
        tFunds = mtFunds
    End Sub

    ''' <summary>
    ''' Checks the enabled tabs in the order stocks, funds, futures and stops at the first failure,
    ''' because each later check runs only while ValidateInput is still True; the user therefore
    ''' sees one message at a time. A disabled tab always passes.
    ''' </summary>
    Friend Function ValidateInput() As Boolean
        ValidateInput = True
        If tabStocks.Enabled Then ValidateInput = ValidateInput And ValidateStocksInput()
        If ValidateInput And TabFunds.Enabled Then ValidateInput = ValidateInput And ValidateFundsInput()
        If ValidateInput And TabFutures.Enabled Then ValidateInput = ValidateInput And ValidateFuturesInput()
    End Function

    ''' <summary>
    ''' Returns False by leaving through Exit Function before the final assignment, since a Boolean
    ''' function result starts as False. Blank boxes pass, matching UpdateCustomValues storing them
    ''' as -999. Only the advisor range and non-negative hits are checked; deviation and reward-risk
    ''' may be any number.
    ''' </summary>
    Private Function ValidateStocksInput() As Boolean
        Dim nValue As Double

        If Not tabStocks.Enabled Then
            ValidateStocksInput = True
            Exit Function
        End If

        If Len(Trim(txtStocksMinAdv.Text)) > 0 Then
            If Not IsNumeric(Trim(txtStocksMinAdv.Text)) Then
                MsgBox(TL("The minimum advisor value for stocks needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            Else
                ' Math.Round rounds half to even, so "100.5" becomes 100 and passes, while "100.6"
                ' becomes 101 and fails the 0 to 100 check.
                nValue = Math.Round(CDbl(Trim(txtStocksMinAdv.Text)))
                If nValue < 0 Or nValue > 100 Then
                    MsgBox(TL("The minimum advisor value needs to be between 0 and 100!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If
            End If
        End If
        If Len(Trim(txtStocksMinHits.Text)) > 0 Then
            If Not IsNumeric(Trim(txtStocksMinHits.Text)) Then
                MsgBox(TL("The minimum number of hits for stocks needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            ElseIf Math.Round(CDbl(Trim(txtStocksMinHits.Text))) < 0 Then
                MsgBox(TL("The minimum number of hits cannot be negative!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If
        If Len(Trim(txtStocksMinDev.Text)) > 0 Then
            If Not IsNumeric(txtStocksMinDev.Text) Then
                MsgBox(TL("The minimum deviation for stocks needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If
        If Len(Trim(txtStocksMinRewRisk.Text)) > 0 Then
            If Not IsNumeric(txtStocksMinRewRisk.Text) Then
                MsgBox(TL("The minimum Reward-Risk value for stocks needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If

        ValidateStocksInput = True
    End Function

    ''' <summary>
    ''' Same checks as ValidateStocksInput against the futures boxes, which hold only the commodity
    ''' currently selected.
    ''' </summary>
    Private Function ValidateFuturesInput() As Boolean
        Dim nValue As Double

        If Not TabFutures.Enabled Then
            ValidateFuturesInput = True
            Exit Function
        End If

        If Len(Trim(txtFuturesMinAdv.Text)) > 0 Then
            If Not IsNumeric(Trim(txtFuturesMinAdv.Text)) Then
                MsgBox(TL("The minimum advisor value for futures needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            Else
                nValue = Math.Round(CDbl(Trim(txtFuturesMinAdv.Text)))
                If nValue < 0 Or nValue > 100 Then
                    MsgBox(TL("The minimum advisor value needs to be between 0 and 100!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If
            End If
        End If
        If Len(Trim(txtFuturesMinHits.Text)) > 0 Then
            If Not IsNumeric(Trim(txtFuturesMinHits.Text)) Then
                MsgBox(TL("The minimum number of hits for futures needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            ElseIf Math.Round(CDbl(Trim(txtFuturesMinHits.Text))) < 0 Then
                MsgBox(TL("The minimum number of hits cannot be negative!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If
        If Len(Trim(txtFuturesMinDev.Text)) > 0 Then
            If Not IsNumeric(txtFuturesMinDev.Text) Then
                MsgBox(TL("The minimum deviation for futures needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If
        If Len(Trim(txtFuturesMinRewRisk.Text)) > 0 Then
            If Not IsNumeric(txtFuturesMinRewRisk.Text) Then
                MsgBox(TL("The minimum Reward-Risk value for futures needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If

        ValidateFuturesInput = True
    End Function

    ''' <summary>
    ''' Same checks as ValidateStocksInput against the funds boxes.
    ''' </summary>
    Private Function ValidateFundsInput() As Boolean
        Dim nValue As Double

        If Not TabFunds.Enabled Then
            ValidateFundsInput = True
            Exit Function
        End If

        If Len(Trim(txtFundsMinAdv.Text)) > 0 Then
            If Not IsNumeric(Trim(txtFundsMinAdv.Text)) Then
                MsgBox(TL("The minimum advisor value for funds needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            Else
                nValue = Math.Round(CDbl(Trim(txtFundsMinAdv.Text)))
                If nValue < 0 Or nValue > 100 Then
                    MsgBox(TL("The minimum advisor value needs to be between 0 and 100!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If
            End If
        End If
        If Len(Trim(txtFundsMinHits.Text)) > 0 Then
            If Not IsNumeric(Trim(txtFundsMinHits.Text)) Then
                MsgBox(TL("The minimum number of hits for funds needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            ElseIf Math.Round(CDbl(Trim(txtFundsMinHits.Text))) < 0 Then
                MsgBox(TL("The minimum number of hits cannot be negative!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If
        If Len(Trim(txtFundsMinDev.Text)) > 0 Then
            If Not IsNumeric(txtFundsMinDev.Text) Then
                MsgBox(TL("The minimum deviation for funds needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If
        If Len(Trim(txtFundsMinRewRisk.Text)) > 0 Then
            If Not IsNumeric(txtFundsMinRewRisk.Text) Then
                MsgBox(TL("The minimum Reward-Risk value for funds needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If
        End If

        ValidateFundsInput = True
    End Function

    ''' <summary>
    ''' Shows -999 as an empty box and any other value as text; integer fields widen to Single on
    ''' the way in, so nMinHits 25 appears as "25". An empty box turns back into -999 in
    ''' UpdateCustomValues, so the marker survives a round trip.
    ''' </summary>
    Private Sub SetKBValue(ByVal oText As TextBox, ByVal fValue As Single)
        If fValue <> -999 Then
            oText.Text = fValue.ToString
        Else
            oText.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds row 0, the custom row, from the four boxes; rows 1 and up are never changed here.
    ''' CInt rounds to the nearest whole number, half to even, so advisor "72.5" is stored as 72 and
    ''' "73.5" as 74.
    ''' </summary>
    Private Sub UpdateCustomValues(ByRef tCannedSettings As CBlockARM2R2.TypeCannedSettings, ByVal oMinAdv As TextBox, ByVal oMinHits As TextBox, ByVal oMinDev As TextBox, ByVal oMinRewRisk As TextBox)
        Dim nMinAdv As Integer = -999
        Dim nMinHits As Integer = -999
        Dim fMinDev As Single = -999
        Dim fMinRewRisk As Single = -999


        If IsNumeric(oMinAdv.Text) Then nMinAdv = CInt(oMinAdv.Text)
        If IsNumeric(oMinHits.Text) Then nMinHits = CInt(oMinHits.Text)
        If IsNumeric(oMinDev.Text) Then fMinDev = CSng(oMinDev.Text)
        If IsNumeric(oMinRewRisk.Text) Then fMinRewRisk = CSng(oMinRewRisk.Text)

        ' Replaces the whole row 0 entry with a new TypeKBLookup, so every field is set from the
        ' boxes at once, with -999 where a box is blank or not numeric.
        tCannedSettings.atKBLookup(0) = New CARM2KB.TypeKBLookup(nMinAdv, nMinHits, fMinDev, fMinRewRisk)
    End Sub

    ''' <summary>
    ''' Finds the commodity by name ignoring case, so "gold" matches "Gold"; the first match wins.
    ''' With no match the function returns its default 0, the entry shown at the top of
    ''' cmbCommodity.
    ''' </summary>
    Private Function GetCommodityIndex(ByVal sName As String) As Integer
        Dim nIndex As Integer


        For nIndex = 0 To matFutures.Length - 1
            If StrComp(matFutures(nIndex).sName, sName, CompareMethod.Text) = 0 Then
                GetCommodityIndex = nIndex
                Exit Function
            End If
        Next nIndex
    End Function
End Class
