' Edits the entry, exit and re-entry order settings of a block-stops strategy block and hands the
' chosen values back to the caller. The caller passes enum settings and four DataTables to
' Initialize before the form is shown, and reads the results with GetValues after OK. Exit
' settings are held by an embedded ctlBlockStopsExits control. Entry and re-entry parameters are
' edited in two grids bound to DataViews, whose RowFilter follows the selected option buttons.
' Grid layouts and the last shown tab are loaded from an ini store keyed by path and unique ID in
' Initialize, and saved back when the form closes.
Option Strict Off
Option Explicit On

Imports EldeLin.modLocalize

Friend Class frmBlockStops

#Region "Class Scoped Variables"
    ''' <summary>
    ''' Holds the exit stops and exit parameter grids. Its mdelAddParam being non-Nothing switches
    ''' this form into the mode where OK becomes Close and entry and re-entry editing is disabled.
    ''' </summary>
    Private ctlStops As New ctlBlockStopsExits()
    ''' <summary>
    ''' Together with msUniqueID, this identifies the ini store for grid layouts and the last tab.
    ''' Both are set in Initialize, and the Closed handler saves only when both are non-empty.
    ''' </summary>
    Private msPath As String
    Private msUniqueID As String
    ''' <summary>
    ''' The caller's table is used directly rather than copied, so edits made through
    ''' mdvEntryParameters, including the deletes and adds in ResetEntryParameters, change the
    ''' caller's rows.
    ''' </summary>
    Private mdtEntryParameters As DataTable
    ''' <summary>
    ''' Created in InitData and bound to tdbEntryParameters; its RowFilter decides which entry rule
    ''' rows the grid shows.
    ''' </summary>
    Private mdvEntryParameters As DataView
    ''' <summary>
    ''' This is the caller's re-entry parameter table, wrapped by mdvReEntryParameters in the same
    ''' way as the entry table.
    ''' </summary>
    Private mdtReEntryParameters As DataTable
    Private mdvReEntryParameters As DataView
    ''' <summary>
    ''' Created in InitGrids after the grid layouts are loaded, wrapping the entry and re-entry
    ''' grids with simple multi-select.
    ''' </summary>
    Private WithEvents moGridEntryParameters As OSUtility.CGrid
    Private WithEvents moGridReEntryParameters As OSUtility.CGrid
#End Region

#Region "Initialize Form Components"
    Protected Overrides Sub InitializeNSComponents()
        ' The exits control is created with the field initializer, so it already exists when this
        ' override runs.
        ctlStops.SetControlSize(lblBlockStopExits)
    End Sub

    Protected Overrides Sub TranslateForm()
        Text = TL("Orders")
        ' With an add-parameter delegate, the form only shows values, so OK is relabelled Close
        ' and Cancel is hidden.
        If ctlStops.mdelAddParam Is Nothing Then
            cmdOK.Text = TL("&OK") : cmdCancel.Text = TL("&Cancel")
            Me.ToolTip1.SetToolTip(Me.cmdOK, TL("Accept the changes."))
            Me.ToolTip1.SetToolTip(Me.cmdCancel, TL("Cancel any changes made."))
        Else
            cmdOK.Text = TL("&Close") : cmdCancel.Visible = False
            Me.ToolTip1.SetToolTip(Me.cmdOK, TL("Closes the form."))
            Me.ToolTip1.SetToolTip(Me.cmdCancel, TL("Cancel any changes made."))
        End If
        tabEntries.Text = TL("Entries") : tabExits.Text = TL("Exits") : tabReEntry.Text = TL("Re-Entry")
        fraEntryExecution.Text = TL("Execution") : fraEntryParameters.Text = TL("Parameters")
        fraEnterTrades.Text = TL("Type of Trades to enter") : fraReEntryExecution.Text = TL("Execution")
        fraReEntryParameters.Text = TL("Parameters")
        cmdDefaultEntryParam.Text = TL("&Defaults")

        optEntryMarketOnClose.Text = TL("M&arket on Close (current bar)") : optEntryMarketOnOpen.Text = TL("&Market on Open (next bar)")
        optEntryMarketRange.Text = TL("Market Above/Below &Range over N-Bars") : optEntryMarketLimit.Text = TL("&Limit Above/Below Range over N-Bars")
        optEntrySWLevel.Text = TL("Signal &Watch Level")
        optEnterLongs.Text = TL("L&ongs") : optEnterShorts.Text = TL("S&horts") : optEnterBoth.Text = TL("&Both")
        cmdDefaultReEntryParam.Text = TL("&Defaults")
        optReentryNone.Text = TL("Do &Not re-enter trades") : optReentryReenter.Text = TL("Re-&Enter trades if stopped out")
        optReentryReverse.Text = TL("&Reverse trades if stopped out")

        ToolTip1.SetToolTip(cmdDefaultEntryParam, TL("Reset the parameters to the default values."))
        ToolTip1.SetToolTip(optEntryMarketOnClose, TL("Entries are executed using 'Market on Close' orders."))
        ToolTip1.SetToolTip(optEntryMarketOnOpen, TL("Entries are executed using 'Market on Open' orders."))
        ToolTip1.SetToolTip(optEntryMarketRange, TL("Entries are executed using 'Market' orders, if price is above/below the Highest-High/Lowest-Low range."))
        ToolTip1.SetToolTip(optEntryMarketLimit, TL("Entries are executed using 'Limit' orders, if price is above/below the Highest-High/Lowest-Low range."))
        ToolTip1.SetToolTip(optEntrySWLevel, TL("Entries are executed at the signal watch level."))

        ToolTip1.SetToolTip(optEnterLongs, TL("Only enter long trades."))
        ToolTip1.SetToolTip(optEnterShorts, TL("Only enter short trades."))
        ToolTip1.SetToolTip(optEnterBoth, TL("Enter both long and short trades."))
        ToolTip1.SetToolTip(cmdDefaultReEntryParam, TL("Reset the parameters to the default values."))
        ToolTip1.SetToolTip(optReentryNone, TL("Don't re-enter a trade, when the trade is stopped out."))
        ToolTip1.SetToolTip(optReentryReenter, TL("Re-enter a trade in the same direction, after it is stopped out."))
        ToolTip1.SetToolTip(optReentryReverse, TL("Re-enter a trade in the opposite direction, after it is stopped out."))
    End Sub
#End Region

    Private Sub frmBlockStops_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        ' Z is passed to the exception filter, which may fill it with native exception details.
        ' The Catch block runs only when the filter returns True; otherwise the exception keeps
        ' propagating. The same pattern is used in every handler below.
        Dim Z As String = String.Empty : Try 'On Error GoTo ErrorHandler 
            ' Len of Nothing is 0, so a form closed without Initialize having run skips saving
            ' instead of opening an ini with no path.
            If (Len(msPath) > 0) And (Len(msUniqueID) > 0) Then
                Dim oIni As New OSUtility.CIni(msPath, msUniqueID)
                ' This runs however the form closes, Cancel included, so layouts and the tab are
                ' saved even when the edits are discarded.
                OSUtility.CGrid.SaveGrid(oIni, Me.ctlStops.tdbStops)
                OSUtility.CGrid.SaveGrid(oIni, Me.ctlStops.tdbParameters)
                OSUtility.CGrid.SaveGrid(oIni, Me.tdbEntryParameters)
                OSUtility.CGrid.SaveGrid(oIni, Me.tdbReEntryParameters)
                oIni.SaveData("General", "LastTabDisplayed", Me.tabOrders.SelectedIndex)
                oIni.Dispose() 'Cleanup
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, Z)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & Z, True)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim Z As String = String.Empty : Try 'On Error GoTo ErrorHandler 

            ' In read-only mode nothing is returned. Setting DialogResult on a modal form closes
            ' it, so Exit Sub needs no explicit Close.
            If mbBlockReadOnly Then Me.DialogResult = Windows.Forms.DialogResult.Cancel : Exit Sub
            ' In delegate mode the result is Cancel, so a caller that checks for OK does not read
            ' values back through GetValues.
            If Not ctlStops.mdelAddParam Is Nothing Then
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Else
                ' If validation fails, DialogResult is left unset and the form stays open for
                ' correction.
                If Me.ValidateInput Then
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            End If

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, Z)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & Z, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim Z As String = String.Empty : Try 'On Error GoTo ErrorHandler 
            ' Closing a modal form without setting DialogResult gives Cancel, so the caller treats
            ' this as discarding the edits.
            Me.Close()
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, Z)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & Z, True)
        End Try
    End Sub

    Private Sub cmdDefaultEntryParam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaultEntryParam.Click
        Dim Z As String = String.Empty : Try 'On Error GoTo ErrorHandler 
            ' Both No and Cancel leave the parameters untouched; only Yes rebuilds them.
            If MsgBox(TL("Do you want to reset the parameters for the entry rule to its default values?"), MsgBoxStyle.YesNoCancel, TL("Reset to default?")) = MsgBoxResult.Yes Then ResetEntryParameters()
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, Z)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & Z, True)
        End Try
    End Sub

    Private Sub cmdDefaultReEntryParam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaultReEntryParam.Click
        Dim Z As String = String.Empty : Try 'On Error GoTo ErrorHandler 
            If MsgBox(TL("Do you want to reset the parameters for the re-entry rule to its default values?"), MsgBoxStyle.YesNoCancel, TL("Reset to default?")) = MsgBoxResult.Yes Then ResetReEntryParameters()
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, Z)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & Z, True)
        End Try
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for the button being cleared as well as the one being set, so this can
    ''' run twice per click. Because it reads only the current checked state, the final filter is
    ''' the same either way.
    ''' </summary>
    Private Sub optEntryCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optEntryMarketOnClose.CheckedChanged, optEntryMarketOnOpen.CheckedChanged, optEntryMarketRange.CheckedChanged, optEntryMarketLimit.CheckedChanged, optEntrySWLevel.CheckedChanged
        Dim Z As String = String.Empty : Try 'On Error GoTo ErrorHandler 
            ' Filter selection: Signal Watch Level shows only SWLevel rows, and either range
            ' option clears the filter to show every row. Market on Close or Market on Open shows
            ' only TimeBoundary rows. For example, choosing Limit gives bRange = True and a filter
            ' of "", so all rows show.
            Dim bSWLevel As Boolean = Me.optEntrySWLevel.Checked
            Dim bRange As Boolean = (Me.optEntryMarketRange.Checked Or Me.optEntryMarketLimit.Checked)
            If bSWLevel Then
                Me.mdvEntryParameters.RowFilter = "EntryRule='SWLevel'"
            Else
                Me.mdvEntryParameters.RowFilter = IIf(bRange, "", "EntryRule='TimeBoundary'")
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, Z)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & Z, True)
        End Try
    End Sub

    Private Sub optReentryCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optReentryReverse.CheckedChanged, optReentryReenter.CheckedChanged, optReentryNone.CheckedChanged
        Dim Z As String = String.Empty : Try 'On Error GoTo ErrorHandler 
            ' Re-entry parameters apply only when trades are re-entered or reversed, so choosing
            ' "none" disables both frames and filters the grid.
            Dim bEnable As Boolean = (Me.optReentryReenter.Checked Or Me.optReentryReverse.Checked)
            Me.fraReEntryParameters.Enabled = bEnable
            Me.fraReEntryOptimization.Enabled = bEnable
            ' The filter value differs from the "ReEntry" rule name written by
            ' ResetReEntryParameters, so those rows are hidden while re-entry is off.
            Me.mdvReEntryParameters.RowFilter = IIf(bEnable, "", "ReEntryRule='blah'")
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, Z)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & Z, True)
        End Try
    End Sub

    Private Sub frmBlockStops_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Z As String = String.Empty : Try 'On Error GoTo ErrorHandler 
            ' In read-only mode the single visible button reads Cancel, matching cmdOK_Click,
            ' which returns Cancel without validating.
            If mbBlockReadOnly Then
                Me.cmdOK.Text = TL("Cancel")
                Me.cmdCancel.Visible = False
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, Z)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & Z, True)
        End Try
    End Sub

    Private Sub tdbEntryParameters_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbEntryParameters.BeforeColUpdate
        ' The typed text is checked against the data type of the bound DataTable column, found
        ' through the grid column's DataField. If the check fails, the old value is put back so
        ' bad text never reaches the table.
        Dim Z As String = String.Empty : Try 'On Error GoTo ErrorHandler 
            ' Validate the data in the column
            ' Get the name of the column 
            Dim sColName As String = e.Column.DataColumn.DataField

            ' Perform the validation
            If OSUtility.CGrid.ValidateGridData(e, Me.mdtEntryParameters.Columns(sColName).DataType, Me.tdbEntryParameters.Columns(e.ColIndex).Text) = False Then
                ' This control was not validated, so restore the old value
                Me.tdbEntryParameters.Columns(e.ColIndex).Text = CStr(e.OldValue)
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, Z)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & Z, True)
        End Try
    End Sub

    Private Sub tdbReEntryParameters_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbReEntryParameters.BeforeColUpdate
        ' Same per-cell check as the entry grid, using the re-entry table's column types.
        Dim Z As String = String.Empty : Try 'On Error GoTo ErrorHandler 
            ' Validate the data in the column
            ' Get the name of the column 
            Dim sColName As String = e.Column.DataColumn.DataField

            ' Perform the validation
            If OSUtility.CGrid.ValidateGridData(e, Me.mdtReEntryParameters.Columns(sColName).DataType, Me.tdbReEntryParameters.Columns(e.ColIndex).Text) = False Then
                ' This control was not validated, so restore the old value
                Me.tdbReEntryParameters.Columns(e.ColIndex).Text = CStr(e.OldValue)
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, Z)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & Z, True)
        End Try
    End Sub

    Friend Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal nEnterTrades As CBlockStops.enumEnterTrades, ByVal nEntryExecution As CBlockStops.enumEntryExecution, ByVal nOptimizeEntryBy As EldeLin.enuCalculationType, ByVal nExitExecution As CBlockStops.enumExitExecution, ByVal nOptimizeExitsBy As EldeLin.enuCalculationType, ByVal nReEntryExecution As CBlockStops.enumReEntryExecution, ByVal nOptimizeReEntryBy As EldeLin.enuCalculationType, ByVal dtStops As DataTable, ByVal dtParameters As DataTable, ByVal dtEntryParameters As DataTable, ByVal dtReEntryParameters As DataTable, ByVal delAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        ' The ini is opened before the grids are initialized and stays open until the saved tab
        ' index has been read.
        Dim oIni As New OSUtility.CIni(sPath, sUniqueID)
        msPath = sPath : msUniqueID = sUniqueID

        ' Without authorization for advanced strategies, the optimization columns are disabled
        ' below, and the flag is also passed to the exits control.
        Dim bAdvancedFeatures As Boolean = modMain.goSecurity.AuthorizedRunAdvancedStrategies()

        ctlStops.Initialize(nExitExecution, nOptimizeExitsBy, dtStops, dtParameters, bAdvancedFeatures, True, delAddParam)
        mdtEntryParameters = dtEntryParameters : mdtReEntryParameters = dtReEntryParameters

        ' Order matters. InitData must create the DataViews before InitExecution checks the option
        ' buttons, because those checks fire the CheckedChanged handlers that set RowFilter on the
        ' views.
        Me.InitGrids()
        Me.InitData()
        Me.InitExecution(nEnterTrades, nEntryExecution, nOptimizeEntryBy, nExitExecution, nOptimizeExitsBy, nReEntryExecution, nOptimizeReEntryBy)

        ' The default is tab 1 when nothing has been saved yet; the Closed handler stores the
        ' value used here on later openings.
        Me.tabOrders.SelectedIndex = oIni.LoadData("General", "LastTabDisplayed", 1)
        oIni.Dispose() 'Cleanup

        If Not bAdvancedFeatures Then
            ' Only the optimization columns are disabled; fixed parameter values stay editable for
            ' unauthorized users.
            OSUtility.CGrid.DisableColumn(tdbEntryParameters, "Optimize")
            OSUtility.CGrid.DisableColumn(tdbEntryParameters, "Min Value")
            OSUtility.CGrid.DisableColumn(tdbEntryParameters, "Max Value")
            OSUtility.CGrid.DisableColumn(tdbEntryParameters, "Increment")
            OSUtility.CGrid.DisableColumn(tdbReEntryParameters, "Optimize")
            OSUtility.CGrid.DisableColumn(tdbReEntryParameters, "Min Value")
            OSUtility.CGrid.DisableColumn(tdbReEntryParameters, "Max Value")
            OSUtility.CGrid.DisableColumn(tdbReEntryParameters, "Increment")
        End If

        ' Signal Watch Level is offered only when SWLvls.mdb exists in the user application path.
        ' InitExecution runs earlier, so this button may already be checked even when it ends up
        ' hidden.
        optEntrySWLevel.Visible = OSUtility.modAppUtils.FileExists(OSUtility.modAppUtils.UserAppPath & "\SWLvls.mdb")

        ' In delegate mode every entry and re-entry frame is locked; only the exits control, which
        ' received the same delegate, keeps its own behavior.
        If Not delAddParam Is Nothing Then
            fraEnterTrades.Enabled = False
            fraEntryExecution.Enabled = False
            fraEntryOptimization.Enabled = False
            fraEntryParameters.Enabled = False
            fraReEntryExecution.Enabled = False
            fraReEntryOptimization.Enabled = False
            fraReEntryParameters.Enabled = False
        End If
    End Sub

    Private Sub InitExecution(ByVal nEntryTrades As CBlockStops.enumEnterTrades, ByVal nEntryExecution As CBlockStops.enumEntryExecution, ByVal nOptimizeEntryBy As EldeLin.enuCalculationType, ByVal nExitExecution As CBlockStops.enumExitExecution, ByVal nOptimizeExitsBy As EldeLin.enuCalculationType, ByVal nReEntryExecution As CBlockStops.enumReEntryExecution, ByVal nOptimizeReEntryBy As EldeLin.enuCalculationType)
        ' An enum value with no matching Case leaves the group as the designer set it. GetValues
        ' then finds no checked button in that group and leaves its ByRef argument unchanged.
        Select Case nEntryTrades
            Case CBlockStops.enumEnterTrades.enuLongs : optEnterLongs.Checked = True
            Case CBlockStops.enumEnterTrades.enuShorts : optEnterShorts.Checked = True
            Case CBlockStops.enumEnterTrades.enuBoth : optEnterBoth.Checked = True
        End Select

        Select Case nEntryExecution
            Case CBlockStops.enumEntryExecution.enuMarketOnClose : optEntryMarketOnClose.Checked = True
            Case CBlockStops.enumEntryExecution.enuMarketOnOpen : optEntryMarketOnOpen.Checked = True
            Case CBlockStops.enumEntryExecution.enuMarketRange : optEntryMarketRange.Checked = True
            Case CBlockStops.enumEntryExecution.enuLimitRange : optEntryMarketLimit.Checked = True
            Case CBlockStops.enumEntryExecution.enuSWLevel : optEntrySWLevel.Checked = True
        End Select
        ' Each optimize-by combo box is set through ctlOptimizationMetrics, and GetValues reads it
        ' back through the same helper.
        ctlOptimizationMetrics.SetOptimizeByComboBox(cmbOptimizeEntryBy, nOptimizeEntryBy)

        Select Case nReEntryExecution
            Case CBlockStops.enumReEntryExecution.enuNone : optReentryNone.Checked = True
            Case CBlockStops.enumReEntryExecution.enuReEnter : optReentryReenter.Checked = True
            Case CBlockStops.enumReEntryExecution.enuReverse : optReentryReverse.Checked = True
        End Select
        ctlOptimizationMetrics.SetOptimizeByComboBox(cmbOptimizeReEntryBy, nOptimizeReEntryBy)

    End Sub

    Private Sub InitGrids()
        Dim oIni As New OSUtility.CIni(msPath, msUniqueID)
        'Entry/ReEntry grids
        Dim stdbStopsLayout_As_Int() As Integer = New Integer() {42, 42, 70, 1, 1, 1}
        Dim stdbParametersLayout_As_Int() As Integer = New Integer() {110, 32, 32, 32, 32, 40}
        Dim tdbEntryParametersLayout_aAs_Int() As Integer = New Integer() {120, 32, 32, 32, 32, 30}
        Dim tdbReEntryParametersLayout_aAs_Int() As Integer = New Integer() {110, 32, 32, 32, 32, 40}

        OSUtility.CGrid.InitGrid(tdbEntryParameters) 'InitializeGrid ONLY after frame is loaded
        OSUtility.CGrid.InitGrid(tdbReEntryParameters) 'InitializeGrid ONLY after frame is loaded

        ' The exits control's two grids are restored here as well, because this form owns the ini
        ' store for all four grids.
        OSUtility.CGrid.LoadGrid(oIni, Me.ctlStops.tdbStops, stdbStopsLayout_As_Int)
        OSUtility.CGrid.LoadGrid(oIni, Me.ctlStops.tdbParameters, stdbParametersLayout_As_Int)
        OSUtility.CGrid.LoadGrid(oIni, Me.tdbEntryParameters, tdbEntryParametersLayout_aAs_Int)
        OSUtility.CGrid.LoadGrid(oIni, Me.tdbReEntryParameters, tdbReEntryParametersLayout_aAs_Int)

        oIni.Dispose() 'Cleanup

        ' The wrappers are created after the layouts are loaded and the ini is disposed; they do
        ' not depend on the ini.
        Me.moGridEntryParameters = New OSUtility.CGrid(Me.tdbEntryParameters, OSUtility.CGrid.enuMultiSelect.enuMultiSelectSimple, False)
        Me.moGridReEntryParameters = New OSUtility.CGrid(Me.tdbReEntryParameters, OSUtility.CGrid.enuMultiSelect.enuMultiSelectSimple, False)

        ' The Parameter column holds each row's index within its rule, which the reset methods
        ' assign, so the user cannot edit it.
        Me.tdbEntryParameters.Splits(0).DisplayColumns("Parameter").Locked = True
        Me.tdbReEntryParameters.Splits(0).DisplayColumns("Parameter").Locked = True

    End Sub

    Private Sub InitData()
        ' The views start with no filter. The CheckedChanged handlers, fired by InitExecution,
        ' then set the filter to match the saved execution option.
        Me.mdvEntryParameters = New DataView(Me.mdtEntryParameters)
        Me.tdbEntryParameters.SetDataBinding(Me.mdvEntryParameters, "", True)

        Me.mdvReEntryParameters = New DataView(Me.mdtReEntryParameters)
        Me.tdbReEntryParameters.SetDataBinding(Me.mdvReEntryParameters, "", True)

    End Sub

    ''' <summary>
    ''' Rebuilds the entry rule rows from the "Highest High Price" indicator's own parameter
    ''' defaults, then adds a trailing Time Limit row.
    ''' </summary>
    Private Sub ResetEntryParameters()
        Dim k As Short
        Dim rowParams As DataRowView
        Dim oIndicator As EldeLin.CIndicatorBase

        ' The filter is cleared first so that hidden rows are deleted too. Otherwise rows for
        ' other entry rules would survive the reset.
        Me.mdvEntryParameters.RowFilter = ""
        Do While Me.mdvEntryParameters.Count > 0
            ' Deleted rows drop out of a DataView showing current rows, so deleting index 0 until
            ' Count is 0 removes every row.
            Me.mdvEntryParameters(0).Delete()
        Loop

        oIndicator = CVotingEngineLib.CreateIndicatorObject(modSDK.gcolAllIndicators.Item("Highest High Price"))

        ' There is one row per indicator parameter, numbered from 0. If NumParameters is 0, the
        ' loop is skipped and the Time Limit row gets Parameter 0.
        For k = 0 To oIndicator.NumParameters - 1
            rowParams = Me.mdvEntryParameters.AddNew()
            rowParams("EntryRule") = oIndicator.Name
            rowParams("Parameter") = k
            rowParams("ParameterName") = oIndicator.ParameterName(k)
            rowParams("Optimize") = oIndicator.ParameterOptimized(k)
            rowParams("MinValue") = oIndicator.ParameterMinValue(k)
            rowParams("MaxValue") = oIndicator.ParameterMaxValue(k)
            rowParams("Increment") = oIndicator.ParameterIncrementValue(k)
            rowParams("DefaultValue") = oIndicator.ParameterFixedValue(k)
            rowParams.EndEdit()
        Next k

        ' Time Limit takes the next index after the indicator's parameters. For example, with 2
        ' indicator parameters the rows are numbered 0, 1 and then 2 for Time Limit. Its range is
        ' 1 to 20 in steps of 1, with a default of 5.
        rowParams = Me.mdvEntryParameters.AddNew()
        rowParams("EntryRule") = oIndicator.Name
        rowParams("Parameter") = oIndicator.NumParameters
        rowParams("ParameterName") = "Time Limit"
        rowParams("Optimize") = False
        rowParams("MinValue") = 1
        rowParams("MaxValue") = 20
        rowParams("Increment") = 1
        rowParams("DefaultValue") = 5
        rowParams.EndEdit()

    End Sub

    ''' <summary>
    ''' Replaces every re-entry row with three fixed rows: N-Times (0 to 3, default 1), Max Loss (1
    ''' to 5, default 1) and Time Limit (1 to 20, default 5), numbered 0 to 2.
    ''' </summary>
    Private Sub ResetReEntryParameters()
        Dim oRowParams As DataRowView

        ' The filter is cleared so the delete loop sees every row. It stays empty afterwards, so
        ' the new rows show even while "Do Not re-enter" is selected, until an option changes.
        Me.mdvReEntryParameters.RowFilter = ""
        Do While Me.mdvReEntryParameters.Count > 0
            Me.mdvReEntryParameters(0).Delete()
        Loop

        oRowParams = Me.mdvReEntryParameters.AddNew()
        oRowParams("ReEntryRule") = "ReEntry"
        oRowParams("Parameter") = 0
        oRowParams("ParameterName") = "N-Times"
        oRowParams("Optimize") = False
        oRowParams("MinValue") = 0
        oRowParams("MaxValue") = 3
        oRowParams("Increment") = 1
        oRowParams("DefaultValue") = 1
        oRowParams.EndEdit()

        oRowParams = Me.mdvReEntryParameters.AddNew()
        oRowParams("ReEntryRule") = "ReEntry"
        oRowParams("Parameter") = 1
        oRowParams("ParameterName") = "Max Loss"
        oRowParams("Optimize") = False
        oRowParams("MinValue") = 1
        oRowParams("MaxValue") = 5
        oRowParams("Increment") = 1
        oRowParams("DefaultValue") = 1
        oRowParams.EndEdit()

        oRowParams = Me.mdvReEntryParameters.AddNew()
        oRowParams("ReEntryRule") = "ReEntry"
        oRowParams("Parameter") = 2
        oRowParams("ParameterName") = "Time Limit"
        oRowParams("Optimize") = False
        oRowParams("MinValue") = 1
        oRowParams("MaxValue") = 20
        oRowParams("Increment") = 1
        oRowParams("DefaultValue") = 5
        oRowParams.EndEdit()

    End Sub

    Friend Sub GetValues(ByRef nEntryTrades As CBlockStops.enumEnterTrades, ByRef nEntryExecution As CBlockStops.enumEntryExecution, ByRef nOptimizeEntryBy As EldeLin.enuCalculationType, ByRef nExitExecution As CBlockStops.enumExitExecution, ByRef nOptimizeExitsBy As EldeLin.enuCalculationType, ByRef nReEntryExecution As CBlockStops.enumReEntryExecution, ByRef nOptimizeReEntryBy As EldeLin.enuCalculationType)

        ' The exit settings come from the exits control; everything else is read from this form's
        ' option buttons and combo boxes.
        ctlStops.GetValues(nExitExecution, nOptimizeExitsBy)

        ' Select Case True takes the first button that is checked. If none is checked, for example
        ' because the hidden Signal Watch button was cleared, the ByRef argument keeps the value
        ' the caller passed in.
        Select Case True
            Case Me.optEnterLongs.Checked : nEntryTrades = CBlockStops.enumEnterTrades.enuLongs
            Case Me.optEnterShorts.Checked : nEntryTrades = CBlockStops.enumEnterTrades.enuShorts
            Case Me.optEnterBoth.Checked : nEntryTrades = CBlockStops.enumEnterTrades.enuBoth
        End Select

        Select Case True
            Case Me.optEntryMarketOnClose.Checked : nEntryExecution = CBlockStops.enumEntryExecution.enuMarketOnClose
            Case Me.optEntryMarketOnOpen.Checked : nEntryExecution = CBlockStops.enumEntryExecution.enuMarketOnOpen
            Case Me.optEntryMarketRange.Checked : nEntryExecution = CBlockStops.enumEntryExecution.enuMarketRange
            Case Me.optEntryMarketLimit.Checked : nEntryExecution = CBlockStops.enumEntryExecution.enuLimitRange
            Case Me.optEntrySWLevel.Checked : nEntryExecution = CBlockStops.enumEntryExecution.enuSWLevel
        End Select

        nOptimizeEntryBy = ctlOptimizationMetrics.GetOptimizeByComboBoxValue(cmbOptimizeEntryBy)

        Select Case True
            Case Me.optReentryNone.Checked : nReEntryExecution = CBlockStops.enumReEntryExecution.enuNone
            Case Me.optReentryReenter.Checked : nReEntryExecution = CBlockStops.enumReEntryExecution.enuReEnter
            Case Me.optReentryReverse.Checked : nReEntryExecution = CBlockStops.enumReEntryExecution.enuReverse
        End Select

        nOptimizeReEntryBy = ctlOptimizationMetrics.GetOptimizeByComboBoxValue(cmbOptimizeReEntryBy)

    End Sub

    Private Function ValidateInput() As Boolean

        ' Only the exit settings are validated here. Entry and re-entry cells are checked one at a
        ' time as they are edited, in the BeforeColUpdate handlers.
        If Not ctlStops.ValidateInput() Then Return False Else Return True

    End Function

End Class
