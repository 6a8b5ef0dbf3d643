' Hosts the exit-stop editor of a strategy block: two grids bound to a stops table and a
' parameters table, plus radio buttons and a units combo for the selected stop's settings.
' Initialize stores the caller's tables, builds the grids and views, creates one stop object per
' stop row, and sets the execution radios. Selecting a stop runs DisplayParameters, which filters
' the parameter view to that stop and loads its hidden Unit, ClosePrices and EntryCalcOption
' values into the controls. The change handlers write edited values back to the same stop row.
' When a strategy-finder delegate is supplied, grid edits are cancelled and clicks are reported
' through the delegate instead.
Imports System.Resources
Imports EldeLin
Imports System.ComponentModel
Imports OSUtility
Imports OSUtility.CGrid
Imports OSUtility.modReporter
Imports OSUtility.modDBUtils
Imports EldeLin.modLocalize

<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Public Class ctlBlockStopsExits
    Inherits EldeLin.ctlBase

    ' Designer Control(s)
    Private WithEvents moGridStops As CGrid
    ''' <summary>
    ''' InitGrids creates both CGrid wrappers. Only the stops wrapper has an event handled here: its
    ''' SelectionChanged refreshes the parameter view.
    ''' </summary>
    Private WithEvents moGridParameters As CGrid

    ' Object Variables
    ' Strategy finder conditional variables
    Friend mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter
    ''' <summary>
    ''' Set by Initialize after InitExecution has run. GenericExitExecution reads it so that
    ''' re-enabling the grids does not bring back optimization columns that Initialize disabled.
    ''' </summary>
    Dim mbOptimizationUI As Boolean ' True if optimization UI elements visible

    ' Collection of stops
    Private mcolStops As SortedList

    ' Table of stops
    Private mdtStops As DataTable
    ''' <summary>
    ''' Unfiltered view over mdtStops and the data source of tdbStops. Handlers find a stop's row
    ''' here by its name and write the hidden per-stop settings into it.
    ''' </summary>
    Private mdvStops As DataView

    ' Table of parameters
    Private mdtParameters As DataTable
    ''' <summary>
    ''' Data source of tdbParameters. DisplayParameters and ResetParameters filter it on the Stop
    ''' field, so at any time it shows only one stop's parameter rows.
    ''' </summary>
    Private mdvParameters As DataView

    Public Sub New()
        InitializeComponent()
    End Sub

    '*****************************************************************
    '* Name:TranslateForm
    '* Type:Sub
    '* Purpose:This procedure initializes all the text for the form
    '*****************************************************************
    Protected Overrides Sub TranslateForm()
        ' Each caption goes through TL so it appears in the current language. An '&' in a caption
        ' marks the mnemonic key of that control.
        Me.Text = TL("Exits")
        ' Group boxes
        Me.fraExitExecution.Text = TL("Execution")
        Me.fraParameters.Text = TL("Parameters")
        Me.fraStopDescription.Text = TL("Stop Description")
        Me.fraEntryCalcOptions.Text = TL("Adjust entry stop level based on:")
        Me.lblPriorBar.Text = TL("Prior Bar:")
        Me.lblCurrentBar.Text = TL("Current Bar:")
        Me.fraCalcOptions.Text = TL("Adjust stop after entry  based on:")
        ' Command Buttons 
        Me.cmdDefaultExitParam.Text = TL("&Defaults")
        ' Radio Buttons
        Me.optExitMarketReversal.Text = TL("Market Reversal")
        Me.optExitMarketOnClose.Text = TL("M&arket on Close (current bar)")
        Me.optExitMarketOnOpen.Text = TL("&Market on Open (next bar)")
        Me.optExitStopMarket.Text = TL("&Stop Market")
        Me.optExitMarketOnCloseThruStop.Text = TL("&Market on Close (current bar) Through Stop")
        Me.optEntryHighLow.Text = TL("High\Low Price")
        Me.optEntryClose.Text = TL("Close Price")
        Me.optEntryEntry.Text = TL("Entry Price")
        Me.optEntryOpen.Text = TL("Open Price")
        Me.optHighLow.Text = TL("High\Low Prices")
        Me.optClose.Text = TL("Close Prices")
        Me.lblUnits.Text = TL("Units:")
    End Sub

    '*****************************************************************************************
    '* NAME:CMDDEFAULTEXITPARAM_CLICK()
    '* TYPE: Sub ()
    '* PURPOSE: This routine resets parameters for selected stop to their default values
    '*****************************************************************************************
    Private Sub cmdDefaultExitParam_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaultExitParam.Click
        Const sPROC_NAME As String = "cmdDefaultExitParam_Click()"
        Dim sNativeError As String = String.Empty
        Dim sName As String

        Try
            ' Exactly one selected stop is needed, because the reset works on one stop name.
            ' Multiple or no selection only shows a message.
            If tdbStops.SelectedRows.Count > 1 Then
                MsgBox(TL("Select only 1 stop, which you want to reset to default values."), MsgBoxStyle.OkOnly, _
                 TL("Too many stops selected"))
            ElseIf tdbStops.SelectedRows.Count = 0 Then
                MsgBox(TL("Select a stop, which you want to reset to default values."), MsgBoxStyle.OkOnly, _
                 TL("No stop selected"))
                Return
            Else
                Dim nRow As Integer = tdbStops.SelectedRows(0)
                sName = CStr(tdbStops.Columns("Stop").CellValue(nRow))
                ' Only a Yes answer resets the parameters. No, Cancel or closing the box leaves
                ' the parameter rows unchanged.
                Select Case MsgBox(TL("Do you want to reset the parameters for stop '%1' to its default values?", sName), MsgBoxStyle.YesNoCancel, _
                TL("Reset to default?"))
                    Case MsgBoxResult.Yes
                        Call ResetParameters(sName)
                End Select
            End If

        Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            ' FilterNativeException runs as the exception filter before this block is entered. It
            ' fills sNativeError, which is appended to the logged stack. An exception for which
            ' the filter returns False is not caught here and propagates to the caller.
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub

    '*****************************************************************
    '* Name:cmbUnits_SelectedIndexChanged
    '* Type:Procedure
    '************ Change Log ***************************************** 
    '* Changed by, date: Handling of the series when multiple series changed via common UI 6/30/2004
    '*****************************************************************
    Private Sub cmbUnits_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbUnits.SelectedIndexChanged
        Const sPROC_NAME As String = "cmbUnits_SelectedIndexChanged()"
        Dim sNativeError As String = String.Empty

        Try

            ' Handlers can fire while the designer sets up controls, before Initialize has
            ' supplied the table. In that case there is nothing to update.
            If mdtStops Is Nothing Then
                Return
            End If

            If tdbStops.SelectedRows.Count <> 1 Then
                ' Set stop internal units
                Exit Try
            Else
                Dim nRow As Integer = tdbStops.SelectedRows(0)
                If nRow < 0 Then
                    ' Index is out of range
                    Return
                Else
                    ' Works on a separate view filtered by stop name, so the shared mdvStops and
                    ' its grid binding are left untouched.
                    Dim sName As String = CStr(tdbStops.Columns("Stop").CellValue(nRow))
                    Dim dvByStopName As New DataView(mdtStops)
                    dvByStopName.RowFilter = "[Stop] = '" & SQLFixup(sName) & "'"

                    ' Combo items were added as ATR, Percent, Points, PIP, so the stored unit code
                    ' is the index plus 1. For example, picking Points (index 2) stores Unit 3.
                    ' The row is written only when the code differs, so DisplayParameters setting
                    ' the combo from the row does not modify it.
                    If dvByStopName.Count = 1 AndAlso _
                            CInt(dvByStopName(0)("Unit")) <> cmbUnits.SelectedIndex + 1 Then
                        dvByStopName(0)("Unit") = cmbUnits.SelectedIndex + 1
                    End If

                    ' Cleanup
                    dvByStopName.Dispose()
                End If
            End If

        Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub

    '*****************************************************************************************
    '* MODULE NAME:OPTCLOSE_PMCHECKEDCHANGED
    '************ Change Log ***************************************** 
    '* Changed by, date: Handling of the series when multiple series changed via common UI 6/30/2004
    '*****************************************************************************************
    Private Sub optClose_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optClose.CheckedChanged
        Const sPROC_NAME As String = "optClose_CheckedChanged()"
        Dim sTemp1 As String, bTemp2 As Boolean
        Dim sNativeError As String = String.Empty
        Dim nIndex As Integer
        Dim nRow As Integer

        Try
            If mdtStops Is Nothing Then
                Return
            End If

            If tdbStops.SelectedRows.Count <> 1 Then
                ' Set stop internal units
                Exit Try
            Else
                nIndex = tdbStops.SelectedRows(0)
                If nIndex < 0 Then
                    ' Index is out of range
                    Return
                Else
                    ' The grid row index can differ from the view position after sorting, so the
                    ' row is found again by a case-insensitive match on the stop name. If no name
                    ' matches, nIndex keeps the selected grid row index.
                    sTemp1 = CStr(tdbStops.Columns("Stop").CellValue(nIndex))
                    bTemp2 = CBool(tdbStops.Columns("Enabled").CellValue(nIndex))

                    For nRow = 0 To tdbStops.RowCount - 1
                        If String.Compare(CStr(mdvStops(nRow)("Stop")), sTemp1, True) = 0 Then
                            nIndex = nRow
                            Exit For
                        End If
                    Next
                    ' ClosePrices is written only when it differs from the radio. When
                    ' DisplayParameters re-checks the radio for a newly selected stop, the row is
                    ' left unmodified and DataChanged is not tripped.
                    If CBool(mdvStops(nIndex)("ClosePrices")) <> optClose.Checked Then
                        With mdvStops(nIndex)
                            .BeginEdit()
                            .Item("ClosePrices") = optClose.Checked
                            .EndEdit()
                        End With
                    End If
                End If
            End If

        Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub

    '*****************************************************************************************
    '* MODULE NAME:optEntryClose_CheckChanged
    '*****************************************************************************************
    Private Sub optEntryClose_CheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optEntryClose.CheckedChanged, optEntryOpen.CheckedChanged, optEntryEntry.CheckedChanged, optEntryHighLow.CheckedChanged
        Const sPROC_NAME As String = "optEntryClose_CheckChanged()"

        Dim sTemp1 As String, bTemp2 As Boolean
        Dim sNativeError As String = String.Empty
        Dim nIndex As Integer
        Dim nRow As Integer
        Dim nOption As INSStops.enuEntryCalcOptions

        Try
            If mdtStops Is Nothing Then
                Return
            End If

            If tdbStops.SelectedRows.Count <> 1 Then
                ' Set stop internal units
                Exit Try
            Else
                nIndex = tdbStops.SelectedRows(0)
                If nIndex < 0 Then
                    ' Index is out of range
                    Return
                Else
                    sTemp1 = CStr(tdbStops.Columns("Stop").CellValue(nIndex))
                    bTemp2 = CBool(tdbStops.Columns("Enabled").CellValue(nIndex))

                    For nRow = 0 To tdbStops.RowCount - 1
                        If String.Compare(CStr(mdvStops(nRow)("Stop")), sTemp1, True) = 0 Then
                            nIndex = nRow
                            Exit For
                        End If
                    Next

                    ' The four entry radios share this handler, so one click raises it for the
                    ' radio that clears and for the one that sets. Select Case True picks the
                    ' first checked radio in this order, which gives the final choice on the
                    ' second call.
                    Select Case True
                        Case optEntryHighLow.Checked
                            nOption = INSStops.enuEntryCalcOptions.enuHighLow
                        Case optEntryClose.Checked
                            nOption = INSStops.enuEntryCalcOptions.enuClose
                        Case optEntryEntry.Checked
                            nOption = INSStops.enuEntryCalcOptions.enuEntry
                        Case optEntryOpen.Checked
                            nOption = INSStops.enuEntryCalcOptions.enuOpen
                    End Select

                    ' The option is stored as the integer value of enuEntryCalcOptions and is
                    ' written only on a real change, as with ClosePrices.
                    If CInt(mdvStops(nIndex)("EntryCalcOption")) <> nOption Then
                        With mdvStops(nIndex)
                            .BeginEdit()
                            .Item("EntryCalcOption") = nOption
                            .EndEdit()
                        End With
                    End If
                End If
            End If

        Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub

    '*****************************************************************************************
    '* MODULE NAME:GenericExitExecution_CheckedChanged
    '*     PURPOSE:When "Market Reversal" set radio is clicked, all UI items related to stops get disabled
    '*****************************************************************************************
    Private Sub GenericExitExecution_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optExitMarketOnOpen.CheckedChanged, _
        optExitMarketOnClose.CheckedChanged, optExitMarketOnCloseThruStop.CheckedChanged, _
        optExitMarketReversal.CheckedChanged, optExitStopMarket.CheckedChanged

        Const sPROC_NAME As String = "GenericExitExecution_CheckedChanged()"
        Dim sNativeError As String = String.Empty

        Try
            ' Market Reversal is the only execution mode that disables the stop and parameter
            ' grids and their frames. Every other mode enables them.
            Dim bEnable As Boolean = Not optExitMarketReversal.Checked

            tdbStops.Enabled = bEnable

            If bEnable = True Then
                CGrid.EnableColumn(tdbStops, "Enabled", True)
                CGrid.EnableColumn(tdbStops, "Optimize", True)
                CGrid.EnableColumn(tdbStops, "Stop", False)
            Else
                CGrid.DisableColumn(tdbStops, "Enabled")
                CGrid.DisableColumn(tdbStops, "Optimize")
                CGrid.DisableColumn(tdbStops, "Stop")
            End If

            tdbParameters.Enabled = bEnable
            ' The optimization columns are re-enabled only when the optimization UI is shown,
            ' keeping them disabled as Initialize left them when it is hidden.
            If bEnable = True Then
                EnableColumn(tdbParameters, "Parameter", False)
                If mbOptimizationUI Then
                    EnableColumn(tdbParameters, "Optimize", True)
                    EnableColumn(tdbParameters, "Min Value", True)
                    EnableColumn(tdbParameters, "Max Value", True)
                    EnableColumn(tdbParameters, "Increment", True)
                End If
                EnableColumn(tdbParameters, "Default", True)
            Else
                DisableColumn(tdbParameters, "Parameter")
                DisableColumn(tdbParameters, "Optimize")
                DisableColumn(tdbParameters, "Min Value")
                DisableColumn(tdbParameters, "Max Value")
                DisableColumn(tdbParameters, "Increment")
                DisableColumn(tdbParameters, "Default")
            End If

            fraParameters.Enabled = bEnable
            fraStopDescription.Enabled = bEnable
            fraStopsOptimization.Enabled = bEnable

        Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub

    ''' <summary>
    ''' Any change of selection in the stops grid, including clearing it, re-filters the parameter
    ''' grid and reloads the per-stop controls.
    ''' </summary>
    Private Sub moGridStops_SelectionChanged() Handles moGridStops.SelectionChanged
        Const sPROC_NAME As String = "moGrid_SelectionChanged()"
        Dim sNativeError As String = String.Empty

        Try
            ' Update parameters
            Call DisplayParameters()

        Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub

    Private Sub tdbStops_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbStops.HeadClick
        Const sPROC_NAME As String = "tdbStops_HeadClick()"
        Dim sNativeError As String = String.Empty

        Try

            ' Ensure rows not locked
            ' This fixes a bug relating to RowsLocked and List binding
            moGridStops.SelectRow(-1)

        Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub

    Private Sub tdbStops_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbStops.BeforeColUpdate
        Const sPROC_NAME As String = "tdbStops_BeforeColUpdate()"
        Dim sNativeError As String = String.Empty

        Try
            ' DataField names the underlying table column, so validation checks the typed text
            ' against that column's DataType rather than the grid caption.
            Dim sField As String = e.Column.DataColumn.DataField

            If mdelAddParam Is Nothing Then
                ' If validation fails, the grid cell is set back to its previous value instead of
                ' the edit being cancelled.
                If ValidateGridData(e, mdtStops.Columns.Item(sField).DataType, tdbStops.Columns(e.ColIndex).Text) = False Then
                    tdbStops.Columns(e.ColIndex).Text = CStr(e.OldValue)
                End If
                ' Ensure edit is committed
                tdbStops.Select()
            Else
                ' In strategy-finder mode no stop cell may be edited. A click on the Enabled cell
                ' is sent on as a boolean field, addressed by the stop name and "Enabled" in the
                ' third and fourth slots of the path array.
                e.Cancel = True

                If StrComp(e.Column.Name, "Enabled", CompareMethod.Text) = 0 Then
                    Dim sStopName As String = tdbStops.Columns("Stop").Text
                    mdelAddParam.Invoke(New String() {Nothing, Nothing, sStopName, "Enabled"}, enuFieldType.enuFieldTypeBoolean, True, -1, 0, 1)
                End If
            End If

        Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub

    Private Sub tdbParameters_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbParameters.BeforeColUpdate
        Const sPROC_NAME As String = "tdbParameters_BeforeColUpdate()"
        Dim sNativeError As String = String.Empty

        Try
            Dim sField As String = e.Column.DataColumn.DataField
            Dim sStopName As String = ""

            If mdelAddParam Is Nothing Then
                ' Validate data
                If ValidateGridData(e, mdtParameters.Columns.Item(sField).DataType, tdbParameters.Columns(e.ColIndex).Text) = False Then
                    tdbParameters.Columns(e.ColIndex).Text = CStr(e.OldValue)
                    Return
                End If

                ' Save default value into CStop object.
                ' This handles validations and setting min/max default values.
                If StrComp(e.Column.Name, "Default", CompareMethod.Text) = 0 Then
                    ' Non-numeric text in the Default column passes through without the
                    ' stop-object check. Only numeric entries are converted to Single and tried on
                    ' the stop.
                    If IsNumeric(tdbParameters.Columns(e.ColIndex).Text) Then
                        Dim nDefaultValue As Single = CSng(tdbParameters.Columns(e.ColIndex).Text)

                        ' The stop object is looked up by the name in the selected stop row.
                        ' mcolStops uses a case-insensitive comparer, and a name that is not in
                        ' the list gives Nothing, which skips the check.
                        sStopName = tdbStops.Columns("Stop").CellText(tdbStops.SelectedRows(0))
                        Dim oStop As CStopBase = CType(mcolStops(sStopName), CStopBase)
                        ' Handles the default PIP value that is outside the min-max valid values limit.
                        If oStop IsNot Nothing Then
                            ' The stop object is given the value and then read back. If it holds
                            ' anything other than what was typed, the old text is restored and the
                            ' user is told. The stop's parameter index is read from the Parameter
                            ' field of the row at the grid's Bookmark in the filtered parameter view.
                            Dim nParamIndex As Integer = CInt(mdvParameters(tdbParameters.Bookmark)("Parameter"))
                            oStop.ParameterValue(nParamIndex) = nDefaultValue
                            ' This is an exact Single comparison. Any change the stop makes to the
                            ' value, such as clamping it into its min–max range, counts as a
                            ' rejection.
                            If nDefaultValue <> oStop.ParameterValue(nParamIndex) Then
                                tdbParameters.Columns(e.ColIndex).Text = CStr(e.OldValue)
                                MsgBox(TL("The parameter value you entered for '%1' is invalid.  Please re-enter.", oStop.ParameterName(nParamIndex)), MsgBoxStyle.Exclamation, TL("Invalid Parameter Value"))
                            End If
                        End If
                    End If
                End If
            Else
                e.Cancel = True
            End If

        Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub

    Private Sub tdbParameters_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbParameters.MouseUp
        Const sPROC_NAME As String = "tdbParameters_MouseUp()"
        Dim sNativeError As String = String.Empty

        Try

            ' Determine if in strategy finder conditional mode
            If mdelAddParam Is Nothing Then
                Return
            End If

            If tdbStops.SelectedRows.Count <> 1 Then
                Return
            End If

            Dim nRow As Integer = tdbStops.SelectedRows(0)
            Dim sStopName As String = CStr(tdbStops.Columns("Stop").CellValue(nRow))

            ' The row under the mouse is used only to ignore clicks that fall outside any row. The
            ' parameter name itself is read from the grid's current row.
            nRow = tdbParameters.RowContaining(e.Y)
            If nRow < 0 Then
                Return
            End If
            Dim sParamName As String = CStr(tdbParameters.Columns("Parameter").CellValue(tdbParameters.Row))
            ' The path holds the stop name and parameter name in the third and fourth slots,
            ' followed by the "Default" field. The first two slots are left Nothing.
            Dim sStopParamFieldPair As String() = {Nothing, Nothing, sStopName, sParamName, "Default"}
            mdelAddParam.Invoke(sStopParamFieldPair, enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)

        Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try
    End Sub

    ' Methods
#Region " Public Methods "
    ''' <summary>
    ''' Returns the same DataTable instance passed to Initialize, so grid edits are already in the
    ''' caller's table without a copy.
    ''' </summary>
    Public ReadOnly Property Stops() As DataTable
        Get
            Const sPROC_NAME As String = "Stops.Get()"
            Dim sNativeError As String = String.Empty

            Try
                Return mdtStops

            Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Like Stops, this returns the caller's parameters table, which holds the rows of every stop,
    ''' not only the filtered ones.
    ''' </summary>
    Public ReadOnly Property Parameters() As DataTable
        Get
            Const sPROC_NAME As String = "Parameters.Get()"
            Dim sNativeError As String = String.Empty

            Try
                Return mdtParameters

            Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The tables must be in place before InitData, which builds views and stop objects from them.
    ''' InitExecution runs after the grids are bound because checking a radio raises
    ''' GenericExitExecution, which changes grid columns.
    ''' </summary>
    Public Sub Initialize(ByVal nExitExecution As CBlockStops.enumExitExecution, _
                          ByVal nOptimizeExitsBy As enuCalculationType, _
                          ByVal dtStops As DataTable, _
                          ByVal dtParameters As DataTable, _
                          ByVal bOptimizationUI As Boolean, _
                          ByVal bExecutionUI As Boolean, _
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        Const sPROC_NAME As String = "Initialize ()"
        Dim sNativeError As String = String.Empty
        Try

            ' Save table references
            mdelAddParam = delAddParam
            mdtStops = dtStops
            mdtParameters = dtParameters

            ' Initialize list
            Me.cmbUnits.Items.Add(TL("ATR"))
            ' The order of these items fixes the unit codes 1 to 4 used by
            ' cmbUnits_SelectedIndexChanged and DisplayParameters.
            Me.cmbUnits.Items.Add(TL("Percent"))
            Me.cmbUnits.Items.Add(TL("Points"))
            Me.cmbUnits.Items.Add(TL("PIP"))

            'Initialize grids
            Call InitGrids()

            ' Initialize table views
            Call InitData()

            ' Initialize certain execution controls
            Call InitExecution(nExitExecution, nOptimizeExitsBy)

            ' Move grid up if execution UI hidden
            If bExecutionUI = False Then
                ' Without the execution frame, the stops grid starts 5 pixels below the parameters
                ' frame's top and stretches to 4 pixels above the control's bottom edge.
                tdbStops.Top = Me.fraParameters.Top + 5
                tdbStops.Height = Me.Height - tdbStops.Top - 4
                fraExitExecution.Visible = False
            End If

            ' Show/hide optimization UI
            mbOptimizationUI = bOptimizationUI
            ' When mbOptimizationUI is False, InitExecution above saw it that way too, so
            ' GenericExitExecution never enabled these columns.
            If bOptimizationUI = False Then
                ' Disable optimization UI elements
                Me.fraStopsOptimization.Visible = False
                CGrid.DisableColumn(Me.tdbStops, "Optimize")
                CGrid.DisableColumn(Me.tdbParameters, "Optimize")
                CGrid.DisableColumn(Me.tdbParameters, "Min Value")
                CGrid.DisableColumn(Me.tdbParameters, "Max Value")
                CGrid.DisableColumn(Me.tdbParameters, "Increment")
            End If

            ' If in strategy finder mode, disable UI elements not used by conditionals
            If Not mdelAddParam Is Nothing Then
                ' Cursors
                tdbStops.Cursor = Cursors.Hand
                ' The hand cursor shows that clicks on the grids send values to the strategy
                ' finder rather than edit cells.
                tdbParameters.Cursor = Cursors.Hand

                ' Disable unsupported GUI
                Me.fraEntryCalcOptions.Enabled = False
                Me.fraExitExecution.Enabled = False
                Me.fraStopsOptimization.Enabled = False
                Me.fraCalcOptions.Enabled = False
                Me.cmdDefaultExitParam.Enabled = False
                Me.cmbUnits.Enabled = False
            End If

        Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Disposes every stop object in mcolStops and then replaces the list with a new empty
    ''' case-insensitive one, so later lookups find nothing instead of a disposed object.
    ''' </summary>
    Private Sub Terminate()
        ' Description: Disposes the stop and block IL objects

        ' Dispose stops
        If mcolStops Is Nothing = False Then
            Dim stop1 As CStopBase
            For Each stop1 In mcolStops.Values
                stop1.Dispose()
            Next
            mcolStops = New SortedList(New CaseInsensitiveComparer)
        End If
    End Sub

    ''' <summary>
    ''' The values are returned through ByRef arguments. If no execution radio is checked,
    ''' nExitExecution keeps whatever value the caller passed in.
    ''' </summary>
    Friend Sub GetValues(ByRef nExitExecution As CBlockStops.enumExitExecution, ByRef nOptimizeExitsBy As enuCalculationType)
        ' Determine exit execution
        Select Case True
            Case optExitMarketReversal.Checked
                nExitExecution = CBlockStops.enumExitExecution.enuMarketReversal
            Case optExitMarketOnClose.Checked
                nExitExecution = CBlockStops.enumExitExecution.enuMarketOnClose
            Case optExitMarketOnOpen.Checked
                nExitExecution = CBlockStops.enumExitExecution.enuMarketOnOpen
            Case optExitStopMarket.Checked
                nExitExecution = CBlockStops.enumExitExecution.enuStopMarket
            Case optExitMarketOnCloseThruStop.Checked
                nExitExecution = CBlockStops.enumExitExecution.enuMarketOnCloseThruStop
        End Select

        ' Get optimize exits by from combo box
        nOptimizeExitsBy = ctlOptimizationMetrics.GetOptimizeByComboBoxValue(cmbOptimizeExitsBy)
    End Sub

    Public Function ValidateInput() As Boolean
        ' Description: Validates user input
        ' Returns: True if success

        Const sPROC_NAME As String = "ValidateInput()"
        Dim sNativeError As String = String.Empty

        Try
            Dim nIndex As Integer
            Dim bChecks As Boolean

            ' Users without advanced-strategy rights may keep stops, but any stop row with
            ' Optimize set makes the whole block fail validation.
            If goSecurity.AuthorizedRunAdvancedStrategies = False Then
                ' see if optimization is on
                For nIndex = 0 To mdvStops.Count - 1
                    If CBool(mdvStops(nIndex)("Optimize")) = True Then
                        bChecks = True
                    End If
                Next

                If bChecks = True Then
                    MsgBox(TL("You're not authorized to optimize stop parameters. This block is disabled!"), MsgBoxStyle.Exclamation, _
                    TL("Not Authorized"))
                    Return False
                End If
            End If

            ' All ok
            Return True

        Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Function

    Public Function DataChanged() As Boolean
        ' Description: Checks data for change
        ' Returns: True if data changed

        Const sPROC_NAME As String = "DataChanged()"
        Dim sNativeError As String = String.Empty

        Try
            ' GetChanges returns Nothing when a table has no added, deleted or modified rows. Or
            ' evaluates both tables. If an exception is caught and logged, the function falls
            ' through and returns False.
            Return mdtStops.GetChanges() IsNot Nothing Or _
                   mdtParameters.GetChanges() IsNot Nothing

        Catch exc As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & "" & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try
    End Function
#End Region

    ' Display methods
#Region " Display Methods "
    Private Sub InitExecution(ByVal nExitExecution As CBlockStops.enumExitExecution, _
                              ByVal nOptimizeExitsBy As enuCalculationType)
        ' Description: Initializes the execution option conrols

        ' Exit execution
        Select Case nExitExecution
            Case CBlockStops.enumExitExecution.enuMarketReversal
                optExitMarketReversal.Checked = True
            Case CBlockStops.enumExitExecution.enuMarketOnClose
                optExitMarketOnClose.Checked = True
            Case CBlockStops.enumExitExecution.enuMarketOnOpen
                optExitMarketOnOpen.Checked = True
            Case CBlockStops.enumExitExecution.enuStopMarket
                optExitStopMarket.Checked = True
            Case CBlockStops.enumExitExecution.enuMarketOnCloseThruStop
                optExitMarketOnCloseThruStop.Checked = True
        End Select

        ' Optimize exits by combo
        ctlOptimizationMetrics.SetOptimizeByComboBox(cmbOptimizeExitsBy, nOptimizeExitsBy)
    End Sub
#End Region

    ' Grids
#Region " Grids "
    ''' <summary>
    ''' Both grids get the shared InitGrid setup before their CGrid wrappers are created over them.
    ''' </summary>
    Private Sub InitGrids()
        ' Description: Initializes the grids
        InitGrid(tdbStops)
        InitGrid(tdbParameters)

        moGridStops = New CGrid(tdbStops, enuMultiSelect.enuMultiSelectSimple, True)
        moGridParameters = New CGrid(tdbParameters, enuMultiSelect.enuMultiSelectSimple, False)

        ' Stops grid
        tdbStops.Splits(0).DisplayColumns("Stop").Locked = True
        ' Unit, ClosePrices and EntryCalcOption are stored in the stop row but hidden. They are
        ' edited through cmbUnits and the radio buttons instead.
        tdbStops.Splits(0).DisplayColumns("Unit").Visible = False
        tdbStops.Splits(0).DisplayColumns("ClosePrices").Visible = False
        tdbStops.Splits(0).DisplayColumns("EntryCalcOption").Visible = False

        ' Inds parameters grid
        tdbParameters.Splits(0).DisplayColumns("Parameter").Locked = True
    End Sub
#End Region

    ' Data
#Region " Data "
    Private Sub InitData()
        Const sPROCEDURE_NAME As String = "InitData()"

        ' Create stops data view
        mdvStops = New DataView(mdtStops)
        ' Binding to the view rather than the table lets row lookups by position in the handlers
        ' use the same order the grid shows.
        tdbStops.SetDataBinding(mdvStops, "", True)

        ' Attach parameters data view
        mdvParameters = New DataView(mdtParameters)
        tdbParameters.SetDataBinding(mdvParameters, "", True)

        ' Create stops
        mcolStops = New SortedList(New CaseInsensitiveComparer)
        Dim stop1 As CStopBase
        Dim iIndex As Integer
        For iIndex = 0 To mdtStops.Rows.Count - 1
            stop1 = CVotingEngineLib.CreateStopObject(CStr(gcolAllStops(CStr(mdtStops.Rows(iIndex).Item("Stop")))))
            mcolStops.Add(stop1.Name, stop1)
        Next

        ' Select first stop
        moGridStops.SelectRow(0)

        ' Display parameters
        If mdtStops.Rows.Count = 0 Then
            Call DisplayParameters()
        End If
    End Sub

    ''' <summary>
    ''' Loads the selected stop's hidden settings into the combo and radios. Setting them raises the
    ''' change handlers, which write back only values that differ from the row, so a plain redisplay
    ''' leaves the tables unchanged.
    ''' </summary>
    Private Sub DisplayParameters()

        ' Ensure grid initialized
        If mdtStops Is Nothing Then
            Return
        End If

        ' Display parameters for selected stop
        If tdbStops.SelectedRows.Count = 1 Then
            ' Filter parameters based on selected stop
            Dim nRow As Integer = tdbStops.SelectedRows(0)
            Dim sStop As String = tdbStops.Columns("Stop").CellText(nRow)
            ' SQLFixup is applied to the name before it is put in the quoted filter, so the filter
            ' string is built from the escaped name.
            mdvParameters.RowFilter = "Stop='" & SQLFixup(sStop) & "'"

            ' Show/hide stop description
            Dim stop1 As CStopBase = CType(mcolStops(sStop), CStopBase)
            lblStopDescription.Text = stop1.Description
            ' The reverse of the units mapping: a stored Unit of 3 selects combo index 2, Points.
            cmbUnits.SelectedIndex = CInt(tdbStops.Columns("Unit").CellText(nRow)) - 1
            ' Close and High\Low are offered only for stops whose object reports CalcOptionUsed.
            ' The stored ClosePrices value is still shown either way.
            optClose.Enabled = stop1.CalcOptionUsed
            optHighLow.Enabled = stop1.CalcOptionUsed
            ' ClosePrices and EntryCalcOption are read from the grid's current row via Value,
            ' while Stop and Unit are read from the selected row via CellText.
            If CBool(tdbStops.Columns("ClosePrices").Value) = True Then
                optClose.Checked = True
            Else
                optHighLow.Checked = True
            End If

            Select Case CInt(tdbStops.Columns("EntryCalcOption").Value)
                Case INSStops.enuEntryCalcOptions.enuHighLow
                    optEntryHighLow.Checked = True
                Case INSStops.enuEntryCalcOptions.enuClose
                    optEntryClose.Checked = True
                Case INSStops.enuEntryCalcOptions.enuEntry
                    optEntryEntry.Checked = True
                Case INSStops.enuEntryCalcOptions.enuOpen
                    optEntryOpen.Checked = True
            End Select


            ' Stop image
            If stop1.DescriptiveImage Is Nothing Then
                ' The picture box is hidden for stops without an image, so the image of the
                ' previous stop is not left on screen.
                picStop.Visible = False
            Else
                picStop.Visible = True
                picStop.Image = stop1.DescriptiveImage
            End If

        Else
            ' Filter parameters based on selected stop
            ' of nothing to force grid property reset
            mdvParameters.RowFilter = "Stop=''"

            ' No stop description
            lblStopDescription.Text = ""
            picStop.Visible = False
        End If

        ' Reset defaults button
        cmdDefaultExitParam.Enabled = (tdbStops.SelectedRows.Count = 1) AndAlso (mdelAddParam Is Nothing)

        ' Reset units combo button
        cmbUnits.Enabled = (tdbStops.SelectedRows.Count = 1) AndAlso (mdelAddParam Is Nothing)

    End Sub

    ''' <summary>
    ''' Uses a new stop object to obtain factory defaults. The object kept in mcolStops for this
    ''' stop is not changed, and the temporary one is disposed at the end.
    ''' </summary>
    Private Sub ResetParameters(ByVal sName As String)
        ' Description: Deletes current parameters and reads defaults

        ' Create stop
        Dim stop1 As CStopBase = CVotingEngineLib.CreateStopObject(CStr(gcolAllStops(sName)))

        ' Delete parameters for stop
        mdvParameters.RowFilter = "Stop='" & SQLFixup(sName) & "'"
        ' Deleted rows drop out of a view that shows current rows, so deleting index 0 repeatedly
        ' empties the filtered set. The rows stay in the table as deletions, which GetChanges
        ' reports.
        While mdvParameters.Count > 0
            mdvParameters(0).Delete()
        End While

        ' Add default parameters
        Dim iIndex As Integer
        For iIndex = 0 To stop1.NumParameters - 1
            ' Enum and boolean parameters get no rows. Parameter keeps the stop's own index, so
            ' indexes can skip. For example, types numeric, boolean, numeric give rows with
            ' Parameter 0 and 2.
            If Not stop1.ParameterType(iIndex) = enuParamType.enuParamTypeEnum And _
                                    Not stop1.ParameterType(iIndex) = enuParamType.enuParamTypeBoolean Then

                ' AddNew on the filtered view adds the row to mdtParameters. Since Stop matches
                ' the current filter, the new row stays visible in the grid.
                With mdvParameters.AddNew
                    .Item("Stop") = sName
                    .Item("Parameter") = iIndex
                    .Item("ParameterName") = stop1.ParameterName(CShort(iIndex))
                    .Item("Optimize") = stop1.ParameterOptimized(iIndex)
                    .Item("MinValue") = stop1.ParameterMinValue(iIndex)
                    .Item("MaxValue") = stop1.ParameterMaxValue(iIndex)
                    .Item("Increment") = stop1.ParameterIncrementValue(iIndex)
                    .Item("DefaultValue") = stop1.ParameterFixedValue(iIndex)
                    .EndEdit()
                End With
            End If
        Next

        ' The filter is left on this stop, which matches what DisplayParameters set for the single
        ' selected stop that was reset.
        stop1.Dispose()
    End Sub
#End Region

End Class
