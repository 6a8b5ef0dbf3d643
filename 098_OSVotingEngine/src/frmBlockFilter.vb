' Edits the filters of a strategy block: a grid of named filters, a grid of numeric parameters for
' the selected filter, and one long and one short condition expression per filter, along with
' consensus, symbol, timeframe and optimization settings. Initialize binds the caller's three
' DataTables through sorted DataViews, and edits are written straight into those tables, while
' GetValues hands the remaining settings back by reference. A change of filter selection drives
' DisplayParameters, which narrows the parameter and condition views to that filter and stores its
' name in msCurrentFilterName for the condition and parameter edits that follow. On OK,
' ValidateInput deletes and rewrites the block's scripts from the enabled filters' conditions, and
' compiles them when an edit has set mbReCompile. When a strategy-finder delegate is passed in,
' editing is blocked, and clicks on grid cells report filter and parameter keys through that
' delegate instead.
Option Strict Off
Option Explicit On

Imports EldeLin.modMain
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports OSUtility
Imports OSUtility.modDBUtils
Imports OSVBA.CIDE
Imports Editor.modVBA3
Imports OSVotingEngine.CBlockFilter

Partial Friend Class frmBlockFilter
    Inherits EldeLin.frmBase
    '-------- Event for variables that are referenced in formula builder -------------------
    Friend Event UpdateVBAFunctionName(ByVal sOldName As String, ByVal sNewName As String)

    '-------- custom delegate to handle the functionality for displaying conditions and parameters Grids in MultiAnalysis while Adding Simulation -----
    Dim mdelAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter

    ''' <summary>
    ''' Embedded optimization settings control: Initialize passes it the stops, the reversing flag
    ''' and the optimize-by value, GetValues reads them back, and its own ValidateInput gives the
    ''' final result of this form's ValidateInput on OK.
    ''' </summary>
    Private WithEvents ctlOptimization As ctlOptimizationMetrics = New ctlOptimizationMetrics

    ''' <summary>
    ''' Strategy file path. The strategy name used for scripts and compiling is its file name
    ''' without extension, and together with msUniqueID it locates the saved grid layouts.
    ''' </summary>
    Private msPath As String
    ''' <summary>
    ''' Besides serving as the layout key, it gates DisplayParameters, which does nothing while it
    ''' is empty, and it prefixes the title of the forming-bar warning.
    ''' </summary>
    Private msUniqueID As String
    ''' <summary>
    ''' Relative timeframe offset where 0 is the current timeframe. Only positive values enable the
    ''' align and previous-full-bar options and trigger the forming-bar warning.
    ''' </summary>
    Private mnTimeFrame As Integer

    ''' <summary>
    ''' Caller's filter table, one row per filter with Name, Enabled and Optimize. Name lookups use
    ''' Rows.Find, which needs a primary key on the table and treats the filter name as that key.
    ''' </summary>
    Private mdtFilters As DataTable
    ''' <summary>
    ''' Sorted by Name so that Find(name) returns the row's position in the bound grid, which is
    ''' then used to select a filter.
    ''' </summary>
    Private mdvFilters As DataView

    ''' <summary>
    ''' Caller's parameter table. Rows point to their filter through Name and carry ParameterName,
    ''' MinValue, MaxValue, Increment, DefaultValue and Optimize.
    ''' </summary>
    Private mdtParameters As DataTable
    ''' <summary>
    ''' Bound to the parameter grid. DisplayParameters points its RowFilter at the selected filter,
    ''' and DeleteFilter points it at the filter being deleted.
    ''' </summary>
    Private mdvParameters As DataView

    ''' <summary>
    ''' Caller's condition table holding expression text per filter name, with bLong telling long
    ''' rows from short ones; AddCondition keeps at most one row per side.
    ''' </summary>
    Private mdtConditions As DataTable
    ''' <summary>
    ''' Not bound to any control. GetCondition, AddCondition, DeleteCondition and DeleteFilter each
    ''' set its RowFilter to the filter they work on before reading or deleting rows.
    ''' </summary>
    Private mdvConditions As DataView

    ''' <summary>
    ''' Grid helpers created in InitGrids. Their SelectionChanged events refresh the detail panes
    ''' and the delete-parameter button.
    ''' </summary>
    Private WithEvents moGridFilters As CGrid
    Private WithEvents moGridParameters As CGrid

    ''' <summary>
    ''' Condition text captured before an edit (on focus, when the Formula Builder opens, or when a
    ''' condition is loaded) so EditCondition can tell whether the text really changed.
    ''' </summary>
    Private msShortOldScript As String
    Private msLongOldScript As String

    ''' <summary>
    ''' Reset at the start of ValidateInput and set only after a compile whose result the user kept;
    ''' read through Compiled.
    ''' </summary>
    Private mbReCompiled As Boolean '----- this flag allows us identify if the complier has re-run because a condition was added.
    ''' <summary>
    ''' Raised by condition edits, filter-grid changes, filter deletes and renames. ValidateInput
    ''' compiles only while it is set, then clears it.
    ''' </summary>
    Private mbReCompile As Boolean '---------- this flag helps to check if the user clicked on and apply button in Formula builder

    ''' <summary>
    ''' Prefix for this block's script names and part-collection entries; SaveCondition builds each
    ''' script name from it plus the filter name.
    ''' </summary>
    Private msNameRoot As String
    ''' <summary>
    ''' Set by DisplayParameters from the single selected row. AddCondition, DeleteCondition,
    ''' DeleteParams and the Formula Builder caption act on this filter.
    ''' </summary>
    Private msCurrentFilterName As String        '---- filter name
    ''' <summary>
    ''' Raised while GetCondition fills the condition boxes and lowered in its Finally block, even
    ''' when loading fails.
    ''' </summary>
    Private mbConditionLock As Boolean

    'Flag to indicate programmatic set of UI properties 
    Private mbUISetProgrammatic As Boolean

    Enum FilterConditions
        AllConditions = 0
        LongCodition = 1
        ShortCondition = 2
    End Enum

    ''' <summary>
    ''' Starts with the condition, library, parameter and delete buttons disabled; GetCondition and
    ''' DisplayParameters enable them once exactly one filter is selected.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        DisableControls()
    End Sub

    ''' <summary>
    ''' Sizes the optimization control from the placeholder label lblctlOptimization and fixes its
    ''' tab position in the form's tab order.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()

        'Add any initialization after the InitializeComponent() call

        ' Code necessary to set up the Optimizer object
        ctlOptimization.SetControlSize(Me.lblctlOptimization)
        ctlOptimization.TabIndex = 9

    End Sub

    Protected Overrides Sub TranslateForm()

        'Translate form captions into local language 
        Me.Text = TL("Filter")

        'put back the current language strings
        Me.fraConfirmation.Text = TL("Symbol && Timeframe")
        Me.fraParameters.Text = TL("Parameters")
        Me.fraFilterConsensus.Text = TL("Entry filter Consensus")
        Me.fraConditions.Text = TL("Conditions")

        Me.lblSymbol.Text = TL("Symbol:")
        Me.lblTimeFrame.Text = TL("Timeframe:")
        Me.lblPercent.Text = TL("%")
        Me.lblLongCondition.Text = TL("Long")
        Me.lblShortCondition.Text = TL("Short")
        ' The two library buttons use different access-key letters so that each has its own
        ' keyboard shortcut.
        Me.CtlLibraryLong.Text = TL("Li&brary")
        Me.CtlLibraryShort.Text = TL("Libra&ry")

        If mdelAddParam Is Nothing Then
            Me.cmdOK.Text = TL("&OK")
            Me.cmdCancel.Text = TL("&Cancel")
        Else
            ' In strategy-finder mode nothing can be changed, so only a Close button remains and
            ' Cancel is hidden.
            Me.cmdOK.Text = TL("&Close")
            Me.cmdCancel.Visible = False
        End If
        Me.cmdDelete.Text = TL("D&elete")
        Me.cmdAdd.Text = TL("&Add")

        Me.cmdEditLong.Text = TL("For&mula Builder")
        Me.cmdEditShort.Text = TL("Formula B&uilder")


        Me.cmdAddParam.Text = TL("Add")
        Me.cmdDelParam.Text = TL("Delete")

        'Form menu context items
        Me.mnuAddFilter.Text = TL("Add")
        Me.mnuDelFilter.Text = TL("Delete")
        Me.mnuRename.Text = TL("Rename")

        'translate filter radio buttons
        Me.optAny.Text = TL("An&y")
        Me.optAll.Text = TL("All")
        Me.optPercent.Text = TL("At &Least")
        Me.chkEnable.Text = TL("&Enable")
        Me.chkOptimize.Text = TL("O&ptimize")

        'translate tooltips
        Me.ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        Me.ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        Me.ToolTip1.SetToolTip(cmdAdd, TL("Add a new filter."))
        Me.ToolTip1.SetToolTip(cmdDelete, TL("Delete the selected filter."))
        Me.ToolTip1.SetToolTip(cmdAddParam, TL("Add a new parameter."))
        Me.ToolTip1.SetToolTip(cmdDelParam, TL("Delete the selected parameter."))
        Me.ToolTip1.SetToolTip(chkEnable, TL("Enable the selected filters."))
        Me.ToolTip1.SetToolTip(chkOptimize, TL("Optimize the selected filters."))
        Me.ToolTip1.SetToolTip(txtSymbol, TL("Specific symbol to analyze, or blank to analyze the current symbol."))
        Me.ToolTip1.SetToolTip(txtTimeFrame, TL("Relative timeframe to analyze."))
        Me.ToolTip1.SetToolTip(cmdAdvanced, TL("Edit advanced settings."))
        Me.ToolTip1.SetToolTip(optAny, TL("A single signal is enough to confirm."))
        Me.ToolTip1.SetToolTip(optAll, TL("All need to fire to confirm."))
        Me.ToolTip1.SetToolTip(optPercent, TL("The specified percentage of signals is required to confirm."))
        Me.ToolTip1.SetToolTip(txtFilterPct, TL("Enter the minimum required consensus percentage"))
        Me.ToolTip1.SetToolTip(CtlLibraryLong, TL("Use named formula from library"))
        Me.ToolTip1.SetToolTip(CtlLibraryShort, TL("Use named formula from library"))
        Me.ToolTip1.SetToolTip(cmdEditLong, TL("Edit Long Condition."))
        Me.ToolTip1.SetToolTip(cmdEditShort, TL("Edit Short Condition."))
        Me.ToolTip1.SetToolTip(txtLongCondition, TL("Display the long condition."))
        Me.ToolTip1.SetToolTip(txtShortCondition, TL("Display the short condition."))


    End Sub

#Region "Formula Builder"

    ''' <summary>
    ''' True only when the last ValidateInput run compiled the scripts and the user kept the result;
    ''' a run without pending edits leaves it False.
    ''' </summary>
    Friend ReadOnly Property Compiled() As Boolean
        Get

            Compiled = mbReCompiled

        End Get
    End Property

    Public Sub frmFormulaBuilder_ApplyButtonClicked(ByVal sender As Object, ByVal e As OSVBA.FormulaBuilderEventArgs)

        Dim sNewCondition As String = String.Empty

    End Sub
    ''' <summary>
    ''' Cancel in the Formula Builder leaves the condition unchanged: it only detaches this form's
    ''' handlers and closes the builder.
    ''' </summary>
    Public Sub frmFormulaBuilder_CancelButtonClicked(ByVal sender As Object, ByVal e As OSVBA.FormulaBuilderEventArgs)

        Dim sNativeErrorMessage As String = String.Empty

        ' The When clause runs FilterNativeException before the handler is chosen. Only exceptions
        ' it accepts are caught and logged together with the text in sNativeErrorMessage, and all
        ' others propagate. Most event handlers in this form use the same pattern.
        Try

            TerminateFormulaBuilder(CType(sender, OSVBA.frmFormulaBuilder))

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub
    ''' <summary>
    ''' Writes the builder's formula into the box for the side the builder was opened for. It then
    ''' runs EditCondition against the text saved when the builder opened, so an unchanged formula
    ''' causes no recompile.
    ''' </summary>
    Public Sub frmFormulaBuilder_OKButtonClicked(ByVal sender As Object, ByVal e As OSVBA.FormulaBuilderEventArgs)

        Dim sNativeErrorMessage As String = String.Empty

        Try
            'set the appropriate text portion depending on whether just one clause is present 
            With CType(sender, OSVBA.frmFormulaBuilder)

                ' LongCondition was set by InitializeFormulaBuilder according to which edit button
                ' opened the builder.
                If .LongCondition Then
                    txtLongCondition.Text = e.FormulaText
                    EditCondition(msLongOldScript, txtLongCondition.Text, True)
                Else
                    txtShortCondition.Text = e.FormulaText
                    EditCondition(msShortOldScript, txtShortCondition.Text, False)
                End If
                ' Handlers are removed before closing so the builder's events no longer reach this
                ' form; the edit button's handler disposes the builder once ShowDialog returns.
                TerminateFormulaBuilder(CType(sender, OSVBA.frmFormulaBuilder))

            End With

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub
    ''' <summary>
    ''' Seeds a new builder with the saved condition text and the current filter name in its
    ''' caption, then hooks its three button events. TerminateFormulaBuilder must later be called
    ''' with the same instance to undo the hooks.
    ''' </summary>
    Private Sub InitializeFormulaBuilder(ByVal oFrm As OSVBA.frmFormulaBuilder, ByVal bLong As Boolean)

        'Initialize the Object
        'We define the caption, Usertype, whether to show the selection button,
        'initial formula text, show save to library, set the Long or Short Condition
        'apply

        oFrm.Initialize(TL("Edit Filter : %1", msCurrentFilterName), Editor.Enums.UserType.EndUser)
        ' Apply, library saving and symbol selection are switched off, so results arrive only
        ' through the OK and Cancel events.
        oFrm.ShowSaveToLibraryButton = False
        oFrm.SetApplyButton = False
        oFrm.ShowSymbolButton = False


        'Symbol Button stays disabled until the consensus architecture is complete
        'set Long or Short condition
        If bLong Then
            oFrm.FormulaText = msLongOldScript
            oFrm.LongCondition = True
        Else
            oFrm.FormulaText = msShortOldScript
            oFrm.LongCondition = False
        End If
        'set all the event handlers for the Callbacks
        AddHandler oFrm.ApplyButtonClick, AddressOf frmFormulaBuilder_ApplyButtonClicked
        AddHandler oFrm.CancelButtonClick, AddressOf frmFormulaBuilder_CancelButtonClicked
        AddHandler oFrm.OKButtonClick, AddressOf frmFormulaBuilder_OKButtonClicked

    End Sub

    ''' <summary>
    ''' Undoes the hooks made by InitializeFormulaBuilder. Removing a handler that is not attached
    ''' is a no-op in .NET, so both the OK and the Cancel path can call this.
    ''' </summary>
    Private Sub TerminateFormulaBuilder(ByVal oFrm As OSVBA.frmFormulaBuilder)

        'Terminate the  object.:
        'Terminate the eventhandlers
        RemoveHandler oFrm.ApplyButtonClick, AddressOf frmFormulaBuilder_ApplyButtonClicked
        RemoveHandler oFrm.CancelButtonClick, AddressOf frmFormulaBuilder_CancelButtonClicked
        RemoveHandler oFrm.OKButtonClick, AddressOf frmFormulaBuilder_OKButtonClicked

        oFrm.Close()

    End Sub

#End Region

    ''' <summary>
    ''' Opens the parameter dialog with the whole parameter table and the current filter name; on OK
    ''' the returned values become a new row in mdtParameters.
    ''' </summary>
    Private Sub cmdAddParam_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddParam.Click

        Dim sNativeErrorMessage As String = String.Empty

        Try

            Dim ofrmParameters As New frmFilterParameters '---Form to add new parameters
            Dim tParam As CBlockFilter.FilterParameters

            'Load form values
            ofrmParameters.Initialize(mdtParameters, Me.msCurrentFilterName)

            'Load form, insert values, and wait
            If ofrmParameters.ShowDialog = Windows.Forms.DialogResult.OK Then

                'Get values from user
                'Declare the user defined type to store values for the new parameter
                tParam = ofrmParameters.GetValues()

                'Add parameter to collection
                AddParameter(tParam)

                'Show parameter is filter is shown
                'Ensure filter has passed validation or that we are currently showing it
                If mdvFilters.Find(tParam.sFilterName) >= 0 Then
                    ' The new row names its own filter through tParam.sFilterName. The grid is
                    ' refreshed only when that name is in mdvFilters: Find returns -1 for an
                    ' unknown name, and then the refresh is skipped.
                    DisplayParameters()
                End If

            End If

            'Close and dispose the form
            ofrmParameters.Dispose()

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Saves both grid layouts under the msPath/msUniqueID key that InitGrids loads from; skipped
    ''' when either value is empty.
    ''' </summary>
    Private Sub frmBlockFilter_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

        Dim sNativeErrorMessage As String = String.Empty

        Try

            'Save tdbgrid layout
            If Len(msPath) > 0 And Len(msUniqueID) > 0 Then
                Dim tIni As New CIni(msPath, msUniqueID)
                CGrid.SaveGrid(tIni, tdbFilters)
                CGrid.SaveGrid(tIni, tdbParameters)
                tIni.Dispose()
            End If

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' In read-only mode the dialog returns Cancel without validating or rebuilding scripts;
    ''' setting DialogResult on a modal form also closes it.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim sNativeErrorMessage As String = String.Empty

        Try

            If mbBlockReadOnly Then
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If
            ' ValidateInput rewrites and possibly compiles the scripts. When it returns False the
            ' dialog stays open so the user can correct the input.
            If ValidateInput() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Captures the text on entry so LostFocus compares against what was there before typing, not
    ''' against an older value.
    ''' </summary>
    Private Sub txtLongCondition_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLongCondition.GotFocus

        Dim sNativeErrorMessage As String = String.Empty

        Try

            msLongOldScript = txtLongCondition.Text

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    Private Sub txtShortCondition_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtShortCondition.GotFocus

        Dim sNativeErrorMessage As String = String.Empty

        Try

            msShortOldScript = txtShortCondition.Text

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Commits typed changes when the box loses focus: changed text replaces the long condition
    ''' row, and emptied text removes it.
    ''' </summary>
    Private Sub txtLongCondition_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLongCondition.LostFocus

        Dim sNativeErrorMessage As String = String.Empty

        Try

            EditCondition(msLongOldScript, txtLongCondition.Text, True)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    Private Sub txtShortCondition_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtShortCondition.LostFocus

        Dim sNativeErrorMessage As String = String.Empty

        Try

            EditCondition(msShortOldScript, txtShortCondition.Text, False)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the Formula Builder modally for the long condition. The old text is captured first
    ''' because InitializeFormulaBuilder seeds the builder with it and the OK handler compares
    ''' against it.
    ''' </summary>
    Private Sub cmdEditLong_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditLong.Click

        Dim sNativeErrorMessage As String = String.Empty

        Try

            'Launch the new formula dialog
            Dim ofrm As OSVBA.frmFormulaBuilder

            ofrm = New OSVBA.frmFormulaBuilder
            msLongOldScript = Me.txtLongCondition.Text

            'set up the Formula Builder before opening it
            InitializeFormulaBuilder(ofrm, True)
            ' Blocks until the builder closes; when its OK or Cancel handler closed it, those
            ' handlers are already detached by the time Dispose runs.
            ofrm.ShowDialog()
            ofrm.Dispose()
            ofrm = Nothing

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub


    ''' <summary>
    ''' Short-side counterpart of cmdEditLong_Click, seeding the builder from msShortOldScript.
    ''' </summary>
    Private Sub cmdEditShort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditShort.Click

        Dim sNativeErrorMessage As String = String.Empty

        Try

            'Launch the new formula dialog
            Dim ofrm As OSVBA.frmFormulaBuilder

            ofrm = New OSVBA.frmFormulaBuilder
            msShortOldScript = Me.txtShortCondition.Text

            InitializeFormulaBuilder(ofrm, False)
            ofrm.ShowDialog()
            ofrm.Dispose()
            ofrm = Nothing

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Close on a modal form yields DialogResult.Cancel. Edits already written into the caller's
    ''' tables are not reverted here.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Dim sNativeErrorMessage As String = String.Empty

        Try

            'Note changes are not saved unless the user hits OK
            Me.Close()

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Lets the user choose a symbol and relative timeframe. On OK the values written into sSymbol
    ''' and mnTimeFrame update the symbol box and the timeframe text.
    ''' </summary>
    Private Sub cmdAdvanced_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdvanced.Click

        Dim sNativeErrorMessage As String = String.Empty
        Dim ofrmAdvanced As frmSymbolTimeframe

        Dim sSymbol As String
        Try
            ofrmAdvanced = New frmSymbolTimeframe
            ofrmAdvanced.Initialize(Me.txtSymbol.Text, mnTimeFrame)
            If ofrmAdvanced.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ofrmAdvanced.GetValues(sSymbol, mnTimeFrame)
                Me.txtSymbol.Text = sSymbol
                ' bEnforceChecks is True here, so a positive timeframe chosen in the dialog resets
                ' the higher-timeframe option to Align.
                InitTimeFrame(mnTimeFrame, True)
            End If
            ofrmAdvanced.Dispose()

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the checkbox state into the Enabled column of mdtFilters, matched through the grid's
    ''' Name column. ValidateInput later saves conditions only for rows whose Enabled is True.
    ''' </summary>
    Private Sub chkEnable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnable.Click

        Dim sNativeErrorMessage As String = String.Empty

        Try

            'Get toggled column
            CGrid.SetFields(Me.tdbFilters, "Name", mdtFilters, "Enabled", Me.chkEnable.Checked)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Same for Optimize. Without the advanced-strategies right, ValidateInput rejects the input if
    ''' any filter has Optimize set.
    ''' </summary>
    Private Sub chkOptimize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOptimize.Click

        Dim sNativeErrorMessage As String = String.Empty

        Try

            'Get toggled column
            CGrid.SetFields(Me.tdbFilters, "Name", mdtFilters, "Optimize", Me.chkOptimize.Checked)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Adds a filter row with a generated name, selects it by its sorted position, and shows its
    ''' still empty parameters and conditions.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click

        Dim sNativeErrorMessage As String = String.Empty

        Try

            Dim sNewName As String
            Dim nRow As Integer

            'Get unique name
            sNewName = GetUniqueFilterName()

            'Add data record and sync.
            AddFilter(sNewName)

            'Select new data record
            nRow = mdvFilters.Find(sNewName)
            ' mdvFilters is sorted by Name, so Find gives the grid index. For example, after
            ' Filter3 is added to Filter0 through Filter2, Find returns 3.
            If nRow >= 0 Then
                Me.moGridFilters.SelectRow(nRow)
            End If

            'Show values
            DisplayParameters()

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes exactly one selected filter after confirmation, together with its parameter and
    ''' condition rows. Any other selection count only shows a message, and No or Cancel in the
    ''' prompt both keep the filter.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click

        Dim sNativeErrorMessage As String = String.Empty

        Try

            Dim nRow As Integer
            Dim sFilterName As String

            If Me.tdbFilters.SelectedRows.Count > 1 Then
                MsgBox(TL("Select only 1 filter, which you want to delete."), MsgBoxStyle.OkOnly, TL("Too many filters selected"))
            ElseIf Me.tdbFilters.SelectedRows.Count = 0 Then
                MsgBox(TL("Select a filter, which you want to delete."), MsgBoxStyle.OkOnly, TL("No filter selected"))
            Else
                'Get name of the filter
                nRow = Me.tdbFilters.SelectedRows(0)
                sFilterName = Me.tdbFilters.Columns("Name").CellValue(nRow)

                'Confirm delete
                If MsgBox(TL("Do you want to delete filter '%1'?", sFilterName), MsgBoxStyle.YesNoCancel, TL("Delete filter?")) = MsgBoxResult.Yes Then
                    DeleteFilter(sFilterName)
                    ' Selects the first row and refreshes the panes. DeleteFilter left both views
                    ' filtered on the deleted name, and DisplayParameters and GetCondition replace
                    ' those filters.
                    moGridFilters.SelectRow(0)
                    DisplayParameters()
                End If
            End If

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes one parameter of the current filter after confirmation. A wrong selection count also
    ''' disables the delete button until the parameter selection changes again.
    ''' </summary>
    Private Sub cmdDelParam_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelParam.Click

        Dim sNativeErrorMessage As String = String.Empty

        Try

            Dim nRow As Integer
            Dim sParamName As String

            'Ensure the param is selected
            If Me.tdbParameters.SelectedRows.Count > 1 Then
                MsgBox(TL("Select only 1 Parameter, which you want to delete."), MsgBoxStyle.OkOnly, TL("Too many Parameters selected"))
                Me.cmdDelParam.Enabled = False
            ElseIf Me.tdbParameters.SelectedRows.Count = 0 Then
                MsgBox(TL("Select a Parameter, which you want to delete."), MsgBoxStyle.OkOnly, TL("No Parameter selected"))
                Me.cmdDelParam.Enabled = False
            Else
                'Get name of the parameter
                nRow = Me.tdbParameters.SelectedRows(0)
                ' DeleteParams matches this name together with msCurrentFilterName, so only the
                ' current filter's parameter of that name is removed.
                sParamName = Me.tdbParameters.Columns("ParameterName").CellValue(nRow)

                'Confirm delete
                If MsgBox(TL("Do you want to delete parameter '%1'?", sParamName), MsgBoxStyle.YesNoCancel, TL("Delete parameter?")) = MsgBoxResult.Yes Then
                    DeleteParams(sParamName)
                    DisplayParameters()
                End If
            End If

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Read-only users can still browse: OK is relabelled Cancel and, through cmdOK_Click, returns
    ''' Cancel.
    ''' </summary>
    Private Sub frmBlockFilter_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim sNativeErrorMessage As String = String.Empty

        Try

            'Security check - all can view, but cannot save updates
            If mbBlockReadOnly Then
                cmdOK.Text = TL("Cancel")
                cmdCancel.Visible = False
            End If

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Each change of filter selection re-runs DisplayParameters, which also updates
    ''' msCurrentFilterName.
    ''' </summary>
    Private Sub moGridFilters_SelectionChanged() Handles moGridFilters.SelectionChanged

        Dim sNativeErrorMessage As String = String.Empty

        Try

            DisplayParameters()

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Re-enables parameter delete after cmdDelParam_Click or a filter-grid change disabled it,
    ''' except in strategy-finder mode.
    ''' </summary>
    Private Sub moGridParameters_SelectionChanged() Handles moGridParameters.SelectionChanged

        Dim sNativeErrorMessage As String = String.Empty

        Try

            cmdDelParam.Enabled = (mdelAddParam Is Nothing)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' A cell change in the filter grid copies the selected row's flags into the checkboxes and
    ''' marks the scripts for recompiling. Parameter delete stays off until a parameter is selected
    ''' again.
    ''' </summary>
    Private Sub tdbFilters_Change(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbFilters.Change

        Dim sNativeErrorMessage As String = String.Empty

        Try

            cmdDelParam.Enabled = False

            GetFlags()
            mbReCompile = True

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Forwards the press to CGrid first so its selection handling still runs, then, on a right
    ''' click outside strategy-finder mode, shows the filter context menu. The menu handlers are
    ''' attached only around the popup and removed after it, so repeated right clicks do not stack
    ''' handlers.
    ''' </summary>
    Private Sub tdbFilters_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbFilters.MouseDown

        Dim sNativeErrorMessage As String = String.Empty

        Try

            moGridFilters.MouseDown(sender, e)   'redirect to the internal CGRID.mousedown
            'Exit if not right button
            If e.Button <> System.Windows.Forms.MouseButtons.Right Then Exit Sub

            'Exit if we are in parameters selection mode for strategyfinder
            If mdelAddParam IsNot Nothing Then Exit Sub

            'Setup handlers
            AddHandler mnuAddFilter.Click, AddressOf RightClickAddFilter
            AddHandler mnuDelFilter.Click, AddressOf RightClickDelFilter
            AddHandler mnuRename.Click, AddressOf RightClickRename

            'Disable commands if no filters are available 
            If Me.tdbFilters.SelectedRows.Count = 0 Then
                mnuDelFilter.Enabled = False
                mnuRename.Enabled = False
            Else
                mnuDelFilter.Enabled = (mdelAddParam Is Nothing)
                mnuRename.Enabled = (mdelAddParam Is Nothing)
            End If

            'Show context menu
            mnuPopup.Show(tdbFilters, New System.Drawing.Point(e.X, e.Y))

            'Enable other events to fire
            goProcess.DoEvents(False)

            'The popup menu is synchronous. The execution will stop at the line above
            'until the user clicks away from the popup, so we already know
            'that the context menu is closed to remove the handlers.
            RemoveHandler mnuAddFilter.Click, AddressOf RightClickAddFilter
            RemoveHandler mnuDelFilter.Click, AddressOf RightClickDelFilter
            RemoveHandler mnuRename.Click, AddressOf RightClickRename

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    Private Sub ttdbFilters_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbFilters.HeadClick

        Dim sNativeErrorMessage As String = String.Empty

        Try

            moGridFilters.SelectRow(-1)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Outside strategy-finder mode, typed values are checked against the DataTable column type and
    ''' the old text is restored on failure. In strategy-finder mode every edit is cancelled, and
    ''' toggling Enabled reports that filter's Enabled flag through the delegate instead.
    ''' </summary>
    Private Sub tdbFilters_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbFilters.BeforeColUpdate

        Dim sNativeErrorMessage As String = String.Empty

        Try

            Dim sField As String

            'Get the toggled field
            sField = e.Column.DataColumn.DataField

            If mdelAddParam Is Nothing Then

                'Validate the user entered value
                If Not CGrid.ValidateGridData(e, mdtFilters.Columns(sField).DataType, Me.tdbFilters.Columns(e.ColIndex).Text) Then
                    tdbFilters.Columns(e.ColIndex).Text = e.OldValue
                End If

            Else

                'Cancel any updates with delegate  
                e.Cancel = True

                'Alter just these two fields for filters 
                'We do nothing for other fields 
                ' 8.7.4.1 Modify strategy parameter syntax once again so that only the three key fields are stored:
                '  - Block name 
                '  - Filter name
                '  - Parameter name
                Dim sFilterName As String
                sFilterName = tdbFilters.Columns("Filter").Text

                If StrComp(e.Column.Name, "Enabled", CompareMethod.Text) = 0 Then
                    ' Only the Enabled column is reported; edits to other columns are cancelled
                    ' without a delegate call. This key array has four elements, while
                    ' tdbParameters_MouseUp sends five.
                    mdelAddParam.Invoke(New String() {Nothing, Nothing, sFilterName, "Enabled"}, EldeLin.enuFieldType.enuFieldTypeBoolean, True, -1, 0, 1)
                End If

            End If
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Three checks run in order, and the first failure restores e.OldValue: the data type, then
    ''' CheckLimitsOfParameters on the new text, then CheckIterations on the row's Max Value, Min
    ''' Value and Increment read as Single. In strategy-finder mode every parameter edit is
    ''' cancelled.
    ''' </summary>
    Private Sub tdbParameters_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbParameters.BeforeColUpdate
        Dim sNativeErrorMessage As String = String.Empty

        Dim sField As String
        Dim sParameter As String
        Dim sMsg As String

        Try
            'Get the toggled field
            sField = e.Column.DataColumn.DataField

            If mdelAddParam Is Nothing Then
                'Validate the user entered value for correct format 
                If Not CGrid.ValidateGridData(e, mdtParameters.Columns(sField).DataType, Me.tdbParameters.Columns(e.ColIndex).Text) Then
                    Me.tdbParameters.Columns(e.ColIndex).Text = e.OldValue

                    'The value is in correct format so apply the restraints logic next such as Max >= Min etc 
                ElseIf Not CheckLimitsOfParameters(Me.tdbParameters.Columns(e.ColIndex).Text, True) Then

                    sParameter = Me.tdbParameters.Columns(e.ColIndex).Text
                    sMsg = TL("'%1' is not a valid numeric value for '%2'.", sParameter, sField)
                    MsgBox(sMsg, MsgBoxStyle.OkOnly, TL("Invalid Data"))

                    Me.tdbParameters.Columns(e.ColIndex).Text = e.OldValue

                ElseIf Not CheckIterations(CType(tdbParameters.Columns("Max Value").Text, Single), _
                                            CType(tdbParameters.Columns("Min Value").Text, Single), _
                                            CType(tdbParameters.Columns("Increment").Text, Single)) Then

                    'Revert to old value as entry raises too many iterations 
                    Me.tdbParameters.Columns(e.ColIndex).Text = e.OldValue

                End If

            Else

                'Cancel any updates
                e.Cancel = True

            End If


        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)

        End Try

    End Sub

    ''' <summary>
    ''' In strategy-finder mode, releasing the mouse over the parameter grid reports the current
    ''' parameter of the single selected filter through the delegate. Nothing happens when no filter
    ''' or several filters are selected.
    ''' </summary>
    Private Sub tdbParameters_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbParameters.MouseUp


        Dim sNativeErrorMessage As String = String.Empty

        Try

            'Only for mouse up clicks from strategy finders
            If mdelAddParam Is Nothing Then Exit Sub

            'Only for single rows
            If Me.tdbFilters.SelectedRows.Count <> 1 Then Exit Sub

            Dim nIndex As Integer
            Dim sFilter As String
            Dim sParameter As String
            Dim oParam(4) As String

            'Create key to rows
            nIndex = Me.tdbFilters.SelectedRows(0)
            sFilter = Me.tdbFilters.Columns("Name").CellValue(nIndex)
            ' tdbParameters.Row is the grid's current row, which the mouse click has just set.
            sParameter = Me.tdbParameters.Columns("Parameter").CellValue(Me.tdbParameters.Row)

            'Insert cancel update parameters here 
            ' 8.7.4.1 Modify strategy parameter syntax once again so that only the three key fields are stored:
            '  - Block name 
            '  - Filter name
            '  - Parameter name
            oParam(0) = Nothing
            oParam(1) = Nothing
            oParam(2) = sFilter
            oParam(3) = sParameter
            oParam(4) = "Default" ' 0 To 4 Elements

            'Use delegate to add this parameter right away
            mdelAddParam.Invoke(oParam, EldeLin.enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the caller's tables and settings, sets the controls from them, and binds the grids;
    ''' it must run before the dialog is shown. mbUISetProgrammatic stays True throughout, so
    ''' option-button changes made here do not raise the forming-bar warning.
    ''' </summary>
    Public Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal dtFilters As DataTable, ByVal dtParameters As DataTable, ByVal dtConditions As DataTable, _
                          ByVal nFilterMethod As CBlockFilter.enuFilterMethod, ByVal fFilterPct As Single, ByVal sSymbol As String, ByVal nTimeFrame As Integer, _
                          ByVal nHigherTimeframesMethod As EldeLin.enuHigherTimeframesMethod, ByVal oStopNBar As EldeLin.CStopBase, ByVal oStopNPP As EldeLin.CStopBase, _
                          ByVal bReversingSignals As Boolean, ByVal nOptimizeBy As EldeLin.enuCalculationType, ByVal sNameRoot As String, _
                          ByVal delAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter)

        mdelAddParam = delAddParam
        msPath = sPath
        msUniqueID = sUniqueID
        mdtFilters = dtFilters
        mdtParameters = dtParameters
        mdtConditions = dtConditions
        txtSymbol.Text = sSymbol
        mnTimeFrame = nTimeFrame
        msNameRoot = sNameRoot

        mbUISetProgrammatic = True

        'Show a hand cursor when picking parameters for strategy finder
        If mdelAddParam IsNot Nothing Then
            tdbFilters.Cursor = Cursors.Hand
            tdbParameters.Cursor = Cursors.Hand
        End If

        ' The percentage arrives as a fraction and is shown times 100, so 0.6 displays as 60;
        ' GetValues and ValidateInput divide by 100 again.
        txtFilterPct.Text = (100 * fFilterPct).ToString()

        ' A method outside these three cases leaves the option buttons as designed.
        Select Case nFilterMethod
            Case CBlockFilter.enuFilterMethod.enuAny
                optAny.Checked = True
            Case CBlockFilter.enuFilterMethod.enuAll
                optAll.Checked = True
            Case CBlockFilter.enuFilterMethod.enuPercent
                optPercent.Checked = True
        End Select

        ' At most one of the three options is checked from the enum. InitTimeFrame then lets
        ' UpdateTimeframesMethodUI switch to Forming bar for a non-positive timeframe.
        optAlignHigherTimeframes.Checked = (nHigherTimeframesMethod = EldeLin.enuHigherTimeframesMethod.enuAlign)
        optUsePreviousFullBar.Checked = (nHigherTimeframesMethod = EldeLin.enuHigherTimeframesMethod.enuUsePreviousBar)
        optFormingBar.Checked = (nHigherTimeframesMethod = EldeLin.enuHigherTimeframesMethod.enuUseCurrentBar)
        fraHigherTimeframes.Visible = True

        ' Order matters: InitGrids creates moGridFilters, which InitData uses to select the first
        ' row, and InitTimeFrame relies on mnTimeFrame set above.
        InitGrids()
        InitTimeFrame(nTimeFrame, False)
        InitData()

        ctlOptimization.Initialize(oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy, Nothing)

        'Security check for advanced strategies
        If Not goSecurity.AuthorizedRunAdvancedStrategies() Then
            ' Without the advanced right, the advanced dialog, the Optimize checkbox and both
            ' Optimize columns are locked; ValidateInput checks the Optimize flags again on OK.
            cmdAdvanced.Enabled = False
            chkOptimize.Enabled = False
            CGrid.DisableColumn(tdbFilters, "Optimize")
            CGrid.DisableColumn(tdbParameters, "Optimize")
        End If

        'Parameter selection mode for strategy finder - no editing
        If delAddParam IsNot Nothing Then
            ' Strategy-finder mode: picks go to the delegate, so the editing buttons, frames and
            ' optimization control are disabled.
            chkEnable.Enabled = False
            chkOptimize.Enabled = False
            cmdAdd.Enabled = False
            cmdAddParam.Enabled = False
            cmdDelete.Enabled = False
            cmdDelParam.Enabled = False
            fraConditions.Enabled = False
            fraConfirmation.Enabled = False
            fraFilterConsensus.Enabled = False
            ctlOptimization.Enabled = False
        End If

        mbUISetProgrammatic = False

    End Sub

    ''' <summary>
    ''' Uses separate texts for zero, positive and negative offsets. Only the positive text has a
    ''' '+' before %1, because a negative number such as -2 already carries its sign.
    ''' </summary>
    Private Sub InitTimeFrame(ByVal nTimeFrame As Integer, ByVal bEnforceChecks As Boolean)

        If nTimeFrame = 0 Then
            txtTimeFrame.Text = TL("Current")
        ElseIf nTimeFrame > 0 Then
            txtTimeFrame.Text = TL("Current +%1", nTimeFrame)
        Else
            txtTimeFrame.Text = TL("Current %1", nTimeFrame)
        End If

        UpdateTimeframesMethodUI(bEnforceChecks)

    End Sub

    ''' <summary>
    ''' Loads the saved column layouts, passing the two width arrays, and then wraps each grid in a
    ''' CGrid helper: extended multi-select for filters, simple for parameters.
    ''' </summary>
    Private Sub InitGrids()

        Dim tIni As New CIni(msPath, msUniqueID)
        Dim anFilterWidths() As Integer = {55, 55, 70, 1}
        Dim anParameterWidths() As Integer = {130, 32, 32, 32, 32, 40}

        'Load grid layouts
        CGrid.InitGrid(tdbFilters)
        CGrid.InitGrid(tdbParameters)
        CGrid.LoadGrid(tIni, tdbFilters, anFilterWidths)
        CGrid.LoadGrid(tIni, tdbParameters, anParameterWidths)

        moGridFilters = New CGrid(tdbFilters, CGrid.enuMultiSelect.enuMultiSelectExtended, True)
        moGridParameters = New CGrid(tdbParameters, CGrid.enuMultiSelect.enuMultiSelectSimple, False)

        ' The key columns Name and Parameter are locked against typing; renaming goes through
        ' RightClickRename, which also raises UpdateVBAFunctionName. FilterBaseName stays bound
        ' but hidden.
        tdbFilters.Splits(0).DisplayColumns("Name").Locked = True
        tdbFilters.Splits(0).DisplayColumns("FilterBaseName").Visible = False
        tdbParameters.Splits(0).DisplayColumns("Parameter").Locked = True

        tIni.Dispose()

    End Sub

    ''' <summary>
    ''' Binds each grid to its own sorted view. The condition view is not bound to a control and
    ''' only serves lookups and edits.
    ''' </summary>
    Private Sub InitData()

        mdvFilters = New DataView(mdtFilters)
        mdvFilters.Sort = "Name"
        tdbFilters.SetDataBinding(mdvFilters, "", True)

        mdvParameters = New DataView(mdtParameters)
        mdvParameters.Sort = "Name, ParameterName"
        tdbParameters.SetDataBinding(mdvParameters, "", True)

        mdvConditions = New DataView(mdtConditions)
        mdvConditions.Sort = "Name"

        ' An empty filter table gets an explicit DisplayParameters call so the parameter view and
        ' condition controls start out cleared.
        moGridFilters.SelectRow(0)
        If mdtFilters.Rows.Count = 0 Then
            DisplayParameters()
        End If

    End Sub

    Public Sub GetValues(ByRef nFilterMethod As CBlockFilter.enuFilterMethod, ByRef fFilterPct As Single, ByRef sSymbol As String, ByRef nTimeFrame As Integer, _
                         ByRef oStopNBar As EldeLin.CStopBase, ByRef oStopNPP As EldeLin.CStopBase, ByRef bReversingSignals As Boolean, _
                         ByRef nOptimizeBy As EldeLin.enuCalculationType, ByRef nHigherTimeframesMethod As EldeLin.enuHigherTimeframesMethod)

        ' Select Case True takes the first checked option; if none is checked, nFilterMethod keeps
        ' the caller's value.
        Select Case True
            Case optAny.Checked
                nFilterMethod = CBlockFilter.enuFilterMethod.enuAny
            Case optAll.Checked
                nFilterMethod = CBlockFilter.enuFilterMethod.enuAll
            Case optPercent.Checked
                nFilterMethod = CBlockFilter.enuFilterMethod.enuPercent
        End Select

        ' Anything that is neither Align nor Previous full bar maps to the current bar.
        If optAlignHigherTimeframes.Checked Then
            nHigherTimeframesMethod = EldeLin.enuHigherTimeframesMethod.enuAlign
        ElseIf optUsePreviousFullBar.Checked Then
            nHigherTimeframesMethod = EldeLin.enuHigherTimeframesMethod.enuUsePreviousBar
        Else
            nHigherTimeframesMethod = EldeLin.enuHigherTimeframesMethod.enuUseCurrentBar
        End If

        fFilterPct = CSng(txtFilterPct.Text) / 100
        ' Returns the trimmed symbol; an all-blank box returns an empty string, which the tooltip
        ' describes as analysing the current symbol. CSng above needs a numeric percentage, which
        ' ValidateInput ensures on OK.
        sSymbol = Trim(txtSymbol.Text)
        nTimeFrame = mnTimeFrame

        ctlOptimization.GetValues(oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy)

    End Sub

    ''' <summary>
    ''' Runs on OK. It checks the consensus percentage, enforces the optimization right, rewrites
    ''' this block's scripts from the enabled filters and, when edits flagged it, compiles them; the
    ''' optimization control's own check decides the final result.
    ''' </summary>
    Private Function ValidateInput() As Boolean

        Dim bOptimize As Boolean
        Dim sErrors As String
        Dim fPct As Single
        Dim sStrategyName As String
        Dim i As Integer
        Dim j As Integer
        Dim aErrors() As OSVBA.CIDE.VBAErrorMsg
        Dim sErrorText As String

        mbReCompiled = False

        'Check the consensus percentage
        If Not IsNumeric(txtFilterPct.Text) Then
            MsgBox(TL("The consensus percentage needs to be a numeric value!"), MsgBoxStyle.Exclamation, TL("Invalid consensus value"))
            ValidateInput = False
            Exit Function
        End If

        ' The accepted range is 0 to 100 inclusive: 100 gives 1.0 and passes, while 100.5 gives
        ' 1.005 and is rejected.
        fPct = CSng(txtFilterPct.Text) / 100
        If fPct < 0 Or fPct > 1 Then
            MsgBox(TL("The consensus percentage needs to be between 0% and 100%!"), MsgBoxStyle.Exclamation, TL("Invalid consensus value"))
            ValidateInput = False
            Exit Function
        End If

        'Security check for optimization
        If Not goSecurity.AuthorizedRunAdvancedStrategies() Then
            ' Scans every filter in the view, disabled ones included; a single Optimize flag
            ' blocks saving.
            For i = 0 To mdvFilters.Count - 1
                If CBool(mdvFilters(i)("Optimize")) Then
                    bOptimize = True
                End If
            Next
            If bOptimize Then
                MsgBox(TL("You're not authorized to optimize filter parameters. This block is disabled!"), MsgBoxStyle.Exclamation, TL("Not Authorized"))
                ValidateInput = False
                Exit Function
            End If
        End If

        'Rebuild the scripts of this block
        sStrategyName = System.IO.Path.GetFileNameWithoutExtension(msPath)
        ' Whenever the checks above pass, the part-collection entries and the existing scripts for
        ' this name root are dropped before the enabled filters are saved again.
        CBlockFilter.CleanPartCollection(msNameRoot)
        CStrategyManager.DeleteScriptsOfThisBlock(sStrategyName, OSVBA.CIDE.ScriptNameFix(msNameRoot), Nothing)

        For j = 0 To mdtFilters.Rows.Count - 1
            ' Deleted rows are skipped before Enabled is read, because the current values of a
            ' deleted DataRow cannot be read. Conditions come from the child rows of the
            ' Conditions relation.
            If mdtFilters.Rows(j).RowState <> DataRowState.Deleted AndAlso CBool(mdtFilters.Rows(j)("Enabled")) Then
                SaveFilterConditions(CStr(mdtFilters.Rows(j)("Name")), mdtFilters.Rows(j).GetChildRows("Conditions"))
            End If
        Next

        ' Compiling happens only when an edit set mbReCompile; otherwise the scripts just saved
        ' are kept without compiling here.
        If mbReCompile Then
            OSVBA.CIDE.GetInstance().Compile(EldeLin.enuVBACompileProject.enuCompileStrategies, sStrategyName, False, False, False, True, DateTime.MinValue, sErrors)
            If sErrors IsNot Nothing AndAlso sErrors.Trim().Length > 0 Then
                aErrors = OSVBA.CIDE.GetFailedFileVBAErrorMsg(sErrors)
                sErrorText = OSVBA.CIDE.ConvertErrorMsgIntoString(aErrors, False, True, "Filter")
                ' Answering No removes the failed scripts and their part entries and keeps the
                ' dialog open; Yes keeps them and continues to the optimization check.
                If MsgBox(TL("The following files have compiling errors: %1 Do you still want to save them?", vbCrLf & sErrorText & vbCrLf), MsgBoxStyle.YesNo, TL("Compile errors")) = MsgBoxResult.No Then
                    OSVBA.CIDE.DeleteFailedScripts(aErrors, EldeLin.enumVBAScriptType.enuFilter, sStrategyName)
                    CBlockFilter.CleanPartCollection(aErrors, msNameRoot)
                    ValidateInput = False
                    Exit Function
                End If
            End If
            mbReCompile = False
            mbReCompiled = True
        End If

        ValidateInput = ctlOptimization.ValidateInput()

    End Function

    ''' <summary>
    ''' Saves each condition row of one filter; its bLong column decides the _Long or _Short suffix
    ''' in SaveCondition.
    ''' </summary>
    Private Sub SaveFilterConditions(ByVal sFilterName As String, ByVal oRows() As DataRow)

        Dim i As Integer

        For i = 0 To oRows.Length - 1
            If CBool(oRows(i)("bLong")) Then
                SaveCondition(True, CStr(oRows(i)("Expression")), sFilterName)
            Else
                SaveCondition(False, CStr(oRows(i)("Expression")), sFilterName)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Refreshes the detail panes. With exactly one filter selected, it filters parameters and
    ''' conditions to that filter and enables editing; with none or several, it clears and disables
    ''' them.
    ''' </summary>
    Private Sub DisplayParameters()

        Dim nRow As Integer
        Dim sFilterName As String

        If Len(msUniqueID) <> 0 Then
            If tdbFilters.SelectedRows.Count = 1 Then
                nRow = tdbFilters.SelectedRows(0)
                ' Reads the Filter column's text, which becomes msCurrentFilterName for later
                ' condition and parameter edits.
                sFilterName = tdbFilters.Columns("Filter").CellText(nRow)
                msCurrentFilterName = sFilterName

                'Show the parameters of the selected filter
                mdvParameters.RowFilter = "Name='" & SQLFixup(sFilterName) & "'"
                cmdAddParam.Enabled = (mdelAddParam Is Nothing)
                cmdDelParam.Enabled = False
                If tdbParameters.SelectedRows.Count = 1 Then
                    nRow = tdbParameters.SelectedRows(0)
                    ' A selection index beyond the filtered view leaves delete disabled. For
                    ' example, row 3 is rejected when the filter shows only 2 parameters.
                    If nRow < mdvParameters.Count Then
                        cmdDelParam.Enabled = (mdelAddParam Is Nothing)
                    End If
                End If

                GetFlags()
                GetCondition(sFilterName)
            Else
                ' A filter on an empty name hides the parameters of every named filter.
                mdvParameters.RowFilter = "Name=''"
                cmdAddParam.Enabled = False
                cmdDelParam.Enabled = False
                DisableCondition()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears both boxes and enables condition editing. It then fills the long and short text from
    ''' the filter's condition rows and stores each as the old script for change detection; a side
    ''' with no row stays empty.
    ''' </summary>
    Private Sub GetCondition(ByVal sFilterName As String)

        Dim i As Integer

        Try
            mbConditionLock = True

            mdvConditions.RowFilter = "Name='" & SQLFixup(sFilterName) & "'"

            txtShortCondition.ReadOnly = False
            txtLongCondition.ReadOnly = False
            txtShortCondition.Text = ""
            txtLongCondition.Text = ""
            cmdEditLong.Enabled = True
            cmdEditShort.Enabled = True
            CtlLibraryLong.Enabled = True
            CtlLibraryShort.Enabled = True
            cmdDelete.Enabled = (mdelAddParam Is Nothing)

            ' If one side has several rows, the last one in the view wins.
            For i = 0 To mdvConditions.Count - 1
                If CBool(mdvConditions(i)("bLong")) Then
                    txtLongCondition.Text = CStr(mdvConditions(i)("Expression"))
                    msLongOldScript = txtLongCondition.Text
                Else
                    txtShortCondition.Text = CStr(mdvConditions(i)("Expression"))
                    msShortOldScript = txtShortCondition.Text
                End If
            Next

        Catch ex As Exception
            Throw ex
        Finally
            mbConditionLock = False
        End Try

    End Sub

    ''' <summary>
    ''' Used when no single filter is selected: condition buttons off, and boxes read-only and
    ''' empty.
    ''' </summary>
    Private Sub DisableCondition()

        cmdEditLong.Enabled = False
        cmdEditShort.Enabled = False
        CtlLibraryLong.Enabled = False
        CtlLibraryShort.Enabled = False
        cmdDelete.Enabled = False
        txtLongCondition.ReadOnly = True
        txtShortCondition.ReadOnly = True
        txtLongCondition.Text = ""
        txtShortCondition.Text = ""

    End Sub

    ''' <summary>
    ''' Copies the first selected filter's Enabled and Optimize cells into the checkboxes; with
    ''' nothing selected they keep their previous state.
    ''' </summary>
    Private Sub GetFlags()

        Dim nRow As Integer

        If tdbFilters.SelectedRows.Count > 0 Then
            nRow = tdbFilters.SelectedRows(0)
            chkEnable.Checked = CBool(tdbFilters.Columns("Enabled").CellText(nRow))
            chkOptimize.Checked = CBool(tdbFilters.Columns("Optimize").CellText(nRow))
        End If

    End Sub

    ''' <summary>
    ''' New filters start enabled and not optimized, and EndEdit commits the row to mdtFilters.
    ''' Conditions and parameters are added later under the same name.
    ''' </summary>
    Private Sub AddFilter(ByVal sNewName As String)

        Dim dvFilters As New DataView(mdtFilters)
        Dim dvParameters As New DataView(mdtParameters)
        Dim drvFilter As DataRowView

        drvFilter = dvFilters.AddNew()
        drvFilter("Name") = sNewName
        drvFilter("Enabled") = True
        drvFilter("Optimize") = False
        drvFilter.EndEdit()

    End Sub

    ''' <summary>
    ''' New parameters are always marked Optimize; their values come from frmFilterParameters and
    ''' are not checked again here.
    ''' </summary>
    Private Sub AddParameter(ByVal tParam As CBlockFilter.FilterParameters)

        Dim dvParameters As New DataView(mdtParameters)
        Dim drvParameter As DataRowView = dvParameters.AddNew()

        drvParameter("Name") = tParam.sFilterName
        drvParameter("Optimize") = True
        drvParameter("ParameterName") = tParam.sName
        drvParameter("MinValue") = tParam.fMin
        drvParameter("MaxValue") = tParam.fMax
        drvParameter("Increment") = tParam.fIncrement
        drvParameter("DefaultValue") = tParam.fDefault
        drvParameter.EndEdit()

    End Sub

    ''' <summary>
    ''' Removes the filter row and all its parameter and condition rows, then flags a recompile;
    ''' nothing happens unless exactly one row has that name.
    ''' </summary>
    Private Sub DeleteFilter(ByVal sName As String)

        Dim dvFilters As New DataView(mdtFilters)

        dvFilters.RowFilter = "Name = '" & SQLFixup(sName) & "'"
        If dvFilters.Count = 1 Then
            dvFilters(0).Delete()

            'Delete the parameters of this filter
            mdvParameters.RowFilter = "Name = '" & SQLFixup(sName) & "'"
            ' Deleting from a filtered view drops the row out of it, so index 0 points at the next
            ' remaining row and the loop ends when none are left.
            Do While mdvParameters.Count > 0
                mdvParameters.Delete(0)
            Loop

            'Delete the conditions of this filter
            mdvConditions.RowFilter = "Name = '" & SQLFixup(sName) & "'"
            Do While mdvConditions.Count > 0
                mdvConditions.Delete(0)
            Loop

            mbReCompile = True
        End If

    End Sub

    ''' <summary>
    ''' Removes the match only when exactly one row has both this filter name and this parameter
    ''' name.
    ''' </summary>
    Private Sub DeleteParams(ByVal sName As String)

        Dim dvParameters As New DataView(mdtParameters)

        dvParameters.RowFilter = "Name ='" & SQLFixup(msCurrentFilterName) & "' And ParameterName ='" & SQLFixup(sName) & "'"
        If dvParameters.Count = 1 Then
            dvParameters(0).Delete()
        End If

    End Sub

    Private Sub DisableControls()

        cmdEditLong.Enabled = False
        cmdEditShort.Enabled = False
        CtlLibraryLong.Enabled = False
        CtlLibraryShort.Enabled = False
        cmdAddParam.Enabled = False
        cmdDelParam.Enabled = False
        cmdDelete.Enabled = False

    End Sub

    ''' <summary>
    ''' Compares trimmed texts without regard to case, so 'Close &gt; Open' and ' close &gt; open '
    ''' count as unchanged and nothing happens. Changed non-empty text replaces the side's condition
    ''' and flags recompiling; emptied text deletes the side's row and returns before the flag is
    ''' set.
    ''' </summary>
    Private Sub EditCondition(ByVal sOldScript As String, ByVal sNewScript As String, ByVal bLong As Boolean)

        If sOldScript Is Nothing Then
            sOldScript = ""
        End If

        If StrComp(sOldScript.Trim(), sNewScript.Trim(), CompareMethod.Text) <> 0 Then
            If sNewScript Is Nothing OrElse sNewScript.Trim().Length = 0 Then
                DeleteCondition(bLong)
                Exit Sub
            End If
            mbReCompile = True
            AddCondition(bLong, sNewScript)
        End If

    End Sub

    ''' <summary>
    ''' Keeps one row per side: it deletes the first existing row of the same side for the current
    ''' filter, then appends the new row.
    ''' </summary>
    Private Sub AddCondition(ByVal bLong As Boolean, ByVal sScript As String)

        Dim i As Integer

        mdvConditions.RowFilter = "Name ='" & SQLFixup(msCurrentFilterName) & "'"

        'Remove the existing condition of the same side
        Do While i <= mdvConditions.Count - 1
            If CBool(mdvConditions(i)("bLong")) Then
                If bLong Then
                    mdvConditions(i).Delete()
                    ' The loop exits right after the delete because the removed row leaves the
                    ' filtered view and would shift later indexes.
                    Exit Do
                End If
            ElseIf Not bLong Then
                mdvConditions(i).Delete()
                Exit Do
            End If
            i = i + 1
        Loop

        AddANewConditionRow(bLong, sScript)

    End Sub

    ''' <summary>
    ''' The row is added through the condition view, so it lands in mdtConditions under
    ''' msCurrentFilterName; EndEdit commits it.
    ''' </summary>
    Private Sub AddANewConditionRow(ByVal bLong As Boolean, ByVal sScript As String)

        Dim drvCondition As DataRowView = mdvConditions.AddNew()

        drvCondition("Name") = msCurrentFilterName
        drvCondition("bLong") = bLong
        drvCondition("Expression") = sScript
        drvCondition.EndEdit()

    End Sub

    ''' <summary>
    ''' Builds the script name from the name root plus the filter name, passed through ScriptNameFix
    ''' and trimmed, then adds a _Long or _Short suffix. It saves the bare expression together with
    ''' a full version that has the filter's parameters inserted.
    ''' </summary>
    Private Sub SaveCondition(ByVal bLong As Boolean, ByVal sScript As String, ByVal sFilterName As String)

        Dim sScriptName As String
        Dim sFilter As String
        Dim aRows() As DataRow
        Dim sFullScript As String

        ' An empty filter name falls back to msCurrentFilterName.
        If sFilterName Is Nothing OrElse sFilterName.Length = 0 Then
            sFilterName = msCurrentFilterName
        End If

        sScriptName = msNameRoot & sFilterName
        sScriptName = OSVBA.CIDE.ScriptNameFix(sScriptName).Trim()
        If bLong Then
            sScriptName &= "_Long"
        Else
            sScriptName &= "_Short"
        End If

        If sScript IsNot Nothing AndAlso sScript.Length <> 0 Then
            sFilter = "Name ='" & SQLFixup(sFilterName) & "'"
            aRows = mdtParameters.Select(sFilter)
            ' Parameters are ordered by CBlockFilter.ParameterComparator before their names and
            ' default values are inserted, so that comparer sets their order in the full script,
            ' not the table.
            Array.Sort(aRows, New CBlockFilter.ParameterComparator)
            sFullScript = CBlockFilter.AddParametersIntoScript(CBlockFilter.LoadParamsNameWithDefaultValues(aRows), sScript)

            'Commented out conditions are not saved
            If Not sScript.StartsWith("'") Then
                CBlockFilter.SaveScript(sScriptName, sScript, sFullScript, EldeLin.enumVBAScriptType.enuFilter, System.IO.Path.GetFileNameWithoutExtension(msPath), True, bLong)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes the first condition row of the requested side for msCurrentFilterName. Exit Sub
    ''' right after the delete avoids iterating a view whose count has just shrunk.
    ''' </summary>
    Private Sub DeleteCondition(ByVal bLong As Boolean)

        Dim i As Integer

        mdvConditions.RowFilter = "Name ='" & SQLFixup(msCurrentFilterName) & "'"

        For i = 0 To mdvConditions.Count - 1
            If bLong Then
                If CBool(mdvConditions(i)("bLong")) Then
                    mdvConditions(i).Delete()
                    Exit Sub
                End If
            ElseIf Not CBool(mdvConditions(i)("bLong")) Then
                mdvConditions(i).Delete()
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Starts at the table's row count and counts up until Rows.Find finds no row with that key.
    ''' For example, with Filter0, Filter1 and Filter3 it tries Filter3 first and then returns
    ''' Filter4.
    ''' </summary>
    Private Function GetUniqueFilterName() As String

        Dim nIndex As Integer = mdtFilters.Rows.Count
        Dim sName As String = "Filter" & nIndex

        Do While mdtFilters.Rows.Find(sName) IsNot Nothing
            nIndex += 1
            sName = "Filter" & nIndex
        Loop

        Return sName

    End Function

    ''' <summary>
    ''' Align and Previous full bar apply only to a positive timeframe. A non-positive timeframe
    ''' forces Forming bar if either is checked; with bEnforceChecks, a positive one forces Align,
    ''' so choosing +1 in the advanced dialog moves from Forming bar to Align.
    ''' </summary>
    Private Sub UpdateTimeframesMethodUI(ByVal bEnforceChecks As Boolean)

        optAlignHigherTimeframes.Enabled = (mnTimeFrame > 0)
        optUsePreviousFullBar.Enabled = (mnTimeFrame > 0)

        If (optAlignHigherTimeframes.Checked OrElse optUsePreviousFullBar.Checked) AndAlso mnTimeFrame <= 0 Then
            optFormingBar.Checked = True
        ElseIf bEnforceChecks AndAlso mnTimeFrame > 0 Then
            optAlignHigherTimeframes.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' The drop-down arrow opens the menu of named formulas for the long side.
    ''' </summary>
    Private Sub ctlLibraryLong_DropdownClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CtlLibraryLong.DropdownClick

        Dim sNativeErrorMessage As String = String.Empty

        Try

            HandleClickDropDown(True)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    Private Sub ctlLibraryShort_DropdownClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CtlLibraryShort.DropdownClick

        Dim sNativeErrorMessage As String = String.Empty

        Try

            HandleClickDropDown(False)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the criteria library modally; its insert event appends the chosen formula to the long
    ''' condition. The handler is removed once the dialog returns.
    ''' </summary>
    Private Sub ctlLibraryLong_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CtlLibraryLong.Click

        Dim sNativeErrorMessage As String = String.Empty

        Try

            Dim ofrmLibrary As New OSVBA.frmCriteriaLibrary

            AddHandler ofrmLibrary.InsertButtonClick, AddressOf InsertLibraryRuleClick
            ofrmLibrary.Initialize(False, EldeLin.enumVBAScriptType.enuTechFormula, False)
            ofrmLibrary.LongCondition = True
            ofrmLibrary.ShowDialog()
            RemoveHandler ofrmLibrary.InsertButtonClick, AddressOf InsertLibraryRuleClick

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    Private Sub ctlLibraryShort_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CtlLibraryShort.Click

        Dim sNativeErrorMessage As String = String.Empty

        Try

            Dim ofrmLibrary As New OSVBA.frmCriteriaLibrary

            AddHandler ofrmLibrary.InsertButtonClick, AddressOf InsertLibraryRuleClick
            ofrmLibrary.Initialize(False, EldeLin.enumVBAScriptType.enuTechFormula, False)
            ofrmLibrary.LongCondition = False
            ofrmLibrary.ShowDialog()
            RemoveHandler ofrmLibrary.InsertButtonClick, AddressOf InsertLibraryRuleClick

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' bText chooses between inserting the formula's full text or a call to it by name; for
    ''' example, a formula named 'MyRule ' becomes 'MyRule()'. The library dialog's LongCondition
    ''' flag picks the side.
    ''' </summary>
    Private Sub InsertLibraryRuleClick(ByVal sender As Object, ByVal e As OSVBA.NamedFormulaEventArgs, ByVal bText As Boolean)

        Dim sNativeErrorMessage As String = String.Empty

        Try

            InsertLibraryRule(CStr(IIf(bText, e.NamedFormula.FormulaText, e.NamedFormula.FormulaName.Trim() & "()")), CType(sender, OSVBA.frmCriteriaLibrary).LongCondition)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Appends the rule after the current trimmed text with a space between them. Because something
    ''' was appended, EditCondition sees a change and flags a recompile.
    ''' </summary>
    Private Sub InsertLibraryRule(ByVal sRule As String, ByVal bLong As Boolean)

        Dim sOldScript As String

        If bLong Then
            sOldScript = txtLongCondition.Text.Trim()
            txtLongCondition.Text = sOldScript & " " & sRule
            EditCondition(sOldScript, txtLongCondition.Text, True)
        Else
            sOldScript = txtShortCondition.Text.Trim()
            txtShortCondition.Text = sOldScript & " " & sRule
            EditCondition(sOldScript, txtShortCondition.Text, False)
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the drop-down menu each time it opens: one item per named formula, a separator when
    ''' there are any, then the library entry. The handlers are removed and the menu cleared as soon
    ''' as ShowContextMenu returns.
    ''' </summary>
    Private Sub HandleClickDropDown(ByVal bLong As Boolean)

        Dim oFormulaMgr As OSVBA.CNamedFormulaMgr = OSVBA.CNamedFormulaMgr.GetInstance()
        oFormulaMgr.Initialize(EldeLin.enumVBAScriptType.enuTechFormula)

        Dim oMenuItem As MenuItem
        Dim oFormulas As SortedList = oFormulaMgr.TechnicalFormulaCollection(EldeLin.enumVBAScriptType.enuTechFormula)
        Dim i As Integer

        'Fill the menu with the named formulas
        If oFormulas IsNot Nothing Then
            For i = 0 To oFormulas.Count - 1
                oMenuItem = mnuNamedFormulas.MenuItems.Add(CStr(oFormulas.GetKey(i)))
                If bLong Then
                    AddHandler oMenuItem.Click, AddressOf ClickLibraryItemLong
                Else
                    AddHandler oMenuItem.Click, AddressOf ClickLibraryItemShort
                End If
            Next
        End If

        If mnuNamedFormulas.MenuItems.Count > 0 Then
            mnuNamedFormulas.MenuItems.Add("-")
        End If

        oMenuItem = mnuNamedFormulas.MenuItems.Add("Open Criteria Library...")
        If bLong Then
            AddHandler oMenuItem.Click, AddressOf ctlLibraryLong_Click
            CtlLibraryLong.ShowContextMenu()
        Else
            AddHandler oMenuItem.Click, AddressOf ctlLibraryShort_Click
            CtlLibraryShort.ShowContextMenu()
        End If

        'The menu is closed now, so remove the handlers
        For i = 0 To mnuNamedFormulas.MenuItems.Count - 3
            ' With N formulas the menu holds N + 2 items, so 0 to Count - 3 covers only the
            ' formula items; with none it holds just the library entry and the loop does not run.
            oMenuItem = mnuNamedFormulas.MenuItems(i)
            If bLong Then
                RemoveHandler oMenuItem.Click, AddressOf ClickLibraryItemLong
            Else
                RemoveHandler oMenuItem.Click, AddressOf ClickLibraryItemShort
            End If
        Next

        ' The library entry is always the last item, added after the separator.
        If bLong Then
            RemoveHandler mnuNamedFormulas.MenuItems(mnuNamedFormulas.MenuItems.Count - 1).Click, AddressOf ctlLibraryLong_Click
        Else
            RemoveHandler mnuNamedFormulas.MenuItems(mnuNamedFormulas.MenuItems.Count - 1).Click, AddressOf ctlLibraryShort_Click
        End If

        ' Clearing leaves the menu empty for the next opening, which the separator test above
        ' relies on.
        mnuNamedFormulas.MenuItems.Clear()

    End Sub

    ''' <summary>
    ''' The menu item's caption is the formula's key, inserted unchanged into the long condition.
    ''' </summary>
    Private Sub ClickLibraryItemLong(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim sNativeErrorMessage As String = String.Empty

        Try

            Dim oMenuItem As MenuItem = CType(sender, MenuItem)
            InsertLibraryRule(oMenuItem.Text, True)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    Private Sub ClickLibraryItemShort(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim sNativeErrorMessage As String = String.Empty

        Try

            Dim oMenuItem As MenuItem = CType(sender, MenuItem)
            InsertLibraryRule(oMenuItem.Text, False)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' The context-menu entries reuse the button handlers, so their selection checks and prompts
    ''' are the same.
    ''' </summary>
    Private Sub RightClickAddFilter(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim sNativeErrorMessage As String = String.Empty

        Try

            cmdAdd_Click(sender, e)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    Private Sub RightClickDelFilter(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim sNativeErrorMessage As String = String.Empty

        Try

            cmdDelete_Click(sender, e)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Renames the single selected filter and prompts again while the new name is taken. An empty
    ''' answer, or the unchanged name ignoring case, cancels.
    ''' </summary>
    Private Sub RightClickRename(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim sNativeErrorMessage As String = String.Empty

        Try

            If Me.tdbFilters.SelectedRows.Count > 1 Then
                MsgBox(TL("Select only 1 filter, which you want to rename."), MsgBoxStyle.OkOnly, TL("Too many filters selected"))
                Exit Sub
            End If
            If Me.tdbFilters.SelectedRows.Count = 0 Then
                MsgBox(TL("Select a filter, which you want to rename."), MsgBoxStyle.OkOnly, TL("No filter selected"))
                Exit Sub
            End If

            Dim sNewName As String
            Dim sOldName As String = tdbFilters.Columns("Filter").CellText(tdbFilters.SelectedRows(0)).Trim()

            sNewName = InputBox("Please enter a filter name", "Enter a filter name", sOldName).Trim()
            If sNewName.Length > 0 AndAlso StrComp(sOldName, sNewName, CompareMethod.Text) <> 0 Then

                'Ask again while the name is in use
                Do While mdtFilters.Rows.Find(sNewName) IsNot Nothing
                    MsgBox(TL("This name has been used, please give another one !"), MsgBoxStyle.Exclamation)
                    sNewName = InputBox("Please enter a filter name", "Enter a filter name", sOldName).Trim()
                    If sNewName.Length = 0 OrElse StrComp(sOldName, sNewName, CompareMethod.Text) = 0 Then
                        Exit Sub
                    End If
                Loop

                ' Setting Name on the row found by the old key renames the filter.
                ' UpdateVBAFunctionName passes the old and new names to listeners, and the scripts
                ' are flagged for recompiling.
                mdtFilters.Rows.Find(sOldName)("Name") = sNewName
                DisplayParameters()
                RaiseEvent UpdateVBAFunctionName(sOldName, sNewName)
                mbReCompile = True
            End If

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

    ''' <summary>
    ''' Warns when the user picks Forming bar with a positive timeframe; programmatic changes made
    ''' during Initialize and unchecking are ignored.
    ''' </summary>
    Private Sub optFormingBar_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optFormingBar.CheckedChanged

        Dim sNativeErrorMessage As String = String.Empty

        Try

            If mbUISetProgrammatic OrElse Not optFormingBar.Checked Then Exit Sub

            If mnTimeFrame > 0 Then
                MsgBox(TL("Forming bar option with a higher timeframe should not be used for strategy testing."), MsgBoxStyle.Exclamation, msUniqueID & " " & TL("Block"))
            End If

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorMessage, True)
        End Try

    End Sub

End Class
