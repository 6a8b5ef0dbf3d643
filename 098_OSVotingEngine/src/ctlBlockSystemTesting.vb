' A user control that edits a block's list of trading systems and their parameters. It also edits
' the symbol, relative timeframe, higher-timeframe method, optimization settings and accepted
' signal direction. The host calls Initialize first, which binds the caller's two DataTables to
' the grids through DataViews; later it reads the results back with GetValues and ValidateInput,
' and calls Terminate to save the grid layouts to the INI. Selecting a system row refilters the
' parameters view to that row's Name and refreshes the flag checkboxes, and the Duplicate, Delete
' and Defaults buttons edit the shared tables directly. When a parameter-adding delegate is
' supplied, the control becomes a picker: grid edits are cancelled and clicks are forwarded to the
' delegate instead.
Imports EldeLin
Imports OSUtility
Imports EldeLin.CPlottableBase
Imports EldeLin.enuHigherTimeframesMethod

Friend Class ctlBlockSystemTesting
    Inherits EldeLin.ctlBase
    ''' <summary>
    ''' Raised only from cmdAdvanced_Click after the dialog returns OK, carrying the timeframe held
    ''' in mnTimeFrame at that point.
    ''' </summary>
    Public Event TimeframeChanged(ByVal nNewTimeframs As Integer)
    ''' <summary>
    ''' Child control for the stop and optimization settings; it is sized and placed from the
    ''' placeholder label lblctlOptimization, filled in Initialize and read back in GetValues.
    ''' </summary>
    Private WithEvents ctlOptimization As New ctlOptimizationMetrics
    ''' <summary>
    ''' When this is not Nothing the control runs in picker mode. Grid edits are cancelled, the
    ''' editing buttons are disabled, and clicks call this delegate with a string path whose first
    ''' two entries are Nothing.
    ''' </summary>
    Public mdelAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter

    ''' <summary>
    ''' Caller-owned table of systems, edited in place by the duplicate, delete and flag handlers;
    ''' no copy is made here.
    ''' </summary>
    Private mdtSystems As DataTable
    ''' <summary>
    ''' View bound to the systems grid, created in InitData with no filter.
    ''' </summary>
    Private mdvSystems As DataView
    ''' <summary>
    ''' Caller-owned table of parameters; each row's Name ties it to a row of the systems table.
    ''' </summary>
    Private mdtParameters As DataTable
    ''' <summary>
    ''' View bound to the parameters grid; DisplayParameters, ResetParameters and DeleteSystem each
    ''' rewrite its RowFilter.
    ''' </summary>
    Private mdvParameters As DataView
    ''' <summary>
    ''' INI path for the grid layouts; Terminate saves only when both this and msUniqueID are
    ''' non-empty.
    ''' </summary>
    Private msPath As String
    ''' <summary>
    ''' INI section key for the grid layouts and a prefix of the warning title; DisplayParameters
    ''' does nothing while it is empty.
    ''' </summary>
    Private msUniqueID As String
    ''' <summary>
    ''' Relative timeframe: 0 is the current one, positive values are higher and negative ones
    ''' lower, as InitTimeFrame displays them.
    ''' </summary>
    Private mnTimeFrame As Integer
    ''' <summary>
    ''' Lets the Align and Previous-bar options be enabled even when mnTimeFrame is 0 or negative.
    ''' </summary>
    Private mbHigherTimeframesFromOutside As Boolean

    Private WithEvents moGridSystems As OSUtility.CGrid
    Private WithEvents moGridParameters As OSUtility.CGrid
    ''' <summary>
    ''' In confirmation mode the Force column and checkbox are hidden and the signal-direction
    ''' captions change.
    ''' </summary>
    Private mbConfirmationDisplay As Boolean
    ''' <summary>
    ''' When False the higher-timeframe options are hidden and InitTimeFrame skips
    ''' UpdateTimeframesMethodUI.
    ''' </summary>
    Private mbEnableAlignTimeframes As Boolean

    'This bool is used to skip UI related event processing when
    'we change the UI via code
    Private mbUISetProgrammatic As Boolean

    ''' <summary>
    ''' Fits the optimization child control to the placeholder label; Initialize repeats this after
    ''' moving the label.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()
        Call ctlOptimization.SetControlSize(lblctlOptimization)
    End Sub

    ''' <summary>
    ''' Reads mbConfirmationDisplay and mdelAddParam, so it gives the right texts only after
    ''' Initialize has set both, which is why Initialize calls it after InitData.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        fraConfirmation.Text = TL("Symbol && Timeframe")
        fraParameters.Text = TL("Parameters")
        lblSymbol.Text = TL("Symbol:")
        lblTimeFrame.Text = TL("Timeframe:")
        cmdDuplicate.Text = TL("D&uplicate")
        cmdDelete.Text = TL("D&elete")
        cmdDefault.Text = TL("&Defaults")
        chkEnable.Text = TL("&Enable")
        chkForce.Text = TL("&Force")
        chkOptimize.Text = TL("O&ptimize")

        If mbConfirmationDisplay Then
            fraEnterTrades.Text = TL("Type of signals to generate to confirm with")
        Else
            fraEnterTrades.Text = TL("Type of signals to generate")
        End If
        optEnterBoth.Text = TL("&Both")
        optEnterLongs.Text = TL("L&ongs")
        optEnterShorts.Text = TL("S&horts")

        ToolTip1.SetToolTip(cmdDuplicate, TL("Duplicate the selected system."))
        ToolTip1.SetToolTip(cmdDelete, TL("Delete the selected system."))
        ToolTip1.SetToolTip(cmdDefault, TL("Reset the parameters to the default values."))

        ToolTip1.SetToolTip(chkEnable, TL("Enable the selected systems."))
        ToolTip1.SetToolTip(chkForce, TL("Force the selected systems."))
        ToolTip1.SetToolTip(chkOptimize, TL("Optimize the selected systems."))

        ToolTip1.SetToolTip(txtSymbol, TL("Specific symbol to analyze, or blank to analyze the current symbol."))
        ToolTip1.SetToolTip(txtTimeFrame, TL("Relative timeframe to analyze."))
        ToolTip1.SetToolTip(cmdAdvanced, TL("Edit advanced settings."))

        If mbConfirmationDisplay Then
            ToolTip1.SetToolTip(optEnterBoth, TL("Generate both long and short signals to confirm with."))
            ToolTip1.SetToolTip(optEnterLongs, TL("Generate only long signals to confirm with."))
            ToolTip1.SetToolTip(optEnterShorts, TL("Generate only short signals to confirm with."))
        Else
            ' The picker branch appends a number to each direction tooltip; the normal branch uses
            ' plain text.
            If Not (mdelAddParam Is Nothing) Then
                ToolTip1.SetToolTip(optEnterBoth, TL("Generate both long and short signals (" & CStr(2) & ")."))
                ToolTip1.SetToolTip(optEnterLongs, TL("Generate long signals only (" & CStr(0) & ")."))
                ToolTip1.SetToolTip(optEnterShorts, TL("Generate short signals only (" & CStr(1) & ")."))
            Else
                ToolTip1.SetToolTip(optEnterBoth, TL("Generate both long and short signals."))
                ToolTip1.SetToolTip(optEnterLongs, TL("Generate long signals only."))
                ToolTip1.SetToolTip(optEnterShorts, TL("Generate short signals only."))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the checkbox state into the Enabled column through CGrid.SetFields, keyed by the Name
    ''' column; the Force and Optimize handlers below follow the same pattern, and all three
    ''' checkboxes are disabled in picker mode.
    ''' </summary>
    Private Sub chkEnable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkEnable.Click
        Dim sNativeInfo As String = String.Empty
        Try

            Call CGrid.SetFields(tdbSystems, "Name", mdtSystems, "Enabled", chkEnable.Checked)

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub


    Private Sub chkForce_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkForce.Click
        Dim sNativeInfo As String = String.Empty
        Try

            Call CGrid.SetFields(tdbSystems, "Name", mdtSystems, "Force", chkForce.Checked)

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub


    Private Sub chkOptimize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOptimize.Click
        Dim sNativeInfo As String = String.Empty
        Try

            Call CGrid.SetFields(tdbSystems, "Name", mdtSystems, "Optimize", chkOptimize.Checked)

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the symbol and timeframe dialog seeded with the current values. On OK, mnTimeFrame is
    ''' passed straight to GetValues, so whatever the dialog leaves in it is displayed and
    ''' announced.
    ''' </summary>
    Private Sub cmdAdvanced_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdvanced.Click
        Dim sNativeInfo As String = String.Empty
        Try
            Dim frmST As frmSymbolTimeframe
            Dim sSymbol As String

            frmST = New frmSymbolTimeframe

            Call frmST.Initialize(txtSymbol.Text, mnTimeFrame)
            If frmST.ShowDialog() = DialogResult.OK Then
                Call frmST.GetValues(sSymbol, mnTimeFrame)
                txtSymbol.Text = sSymbol
                ' bEnforceChecks is True here, so a user-chosen higher timeframe switches the
                ' method to Align by default.
                Call InitTimeFrame(mnTimeFrame, True) 'Update UI
                RaiseEvent TimeframeChanged(mnTimeFrame) 'Notify others
            End If

            Call frmST.Dispose()
            frmST = Nothing
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub


    ''' <summary>
    ''' Resets the parameters of exactly one selected system; zero or several selected rows only
    ''' show a message, and only the answer Yes proceeds.
    ''' </summary>
    Private Sub cmdDefault_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDefault.Click
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sName As String
            Dim sSystemBaseName As String
            Dim nRow As Integer

            If tdbSystems.SelectedRows.Count > 1 Then
                MsgBox(TL("Select only 1 system, which you want to reset to default values."), , TL("Too many systems selected"))
            ElseIf tdbSystems.SelectedRows.Count = 0 Then
                MsgBox(TL("Select a system, which you want to reset to default values."), , TL("No system selected"))
            Else
                nRow = tdbSystems.SelectedRows(0)
                ' The hidden SystemBaseName column names the system definition that
                ' ResetParameters looks up in gcolAllSystems.
                sSystemBaseName = tdbSystems.Columns("SystemBaseName").CellValue(nRow)
                sName = tdbSystems.Columns("Name").CellValue(nRow)
                If MsgBox(TL("Do you want to reset the parameters for system '%1' to its default values?", sName), MsgBoxStyle.YesNoCancel, TL("Reset to default?")) = MsgBoxResult.Yes Then
                    Call ResetParameters(sName, sSystemBaseName)
                End If
            End If

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one selected system only if another row shares its base System value. For example,
    ''' with rows "X" and "X:1" both of System X the count is 2 and deletion is allowed; once only
    ''' "X" is left the count is 1 and it is refused.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim sNativeInfo As String = String.Empty
        Try

            Dim sName As String
            Dim sSystemBaseName As String
            Dim nRow As Integer

            If tdbSystems.SelectedRows.Count > 1 Then
                MsgBox(TL("Select only 1 system, which you want to delete."), , TL("Too many systems selected"))
            ElseIf tdbSystems.SelectedRows.Count = 0 Then
                MsgBox(TL("Select a system, which you want to delete."), , TL("No system selected"))
            Else
                nRow = tdbSystems.SelectedRows(0)
                sSystemBaseName = tdbSystems.Columns("SystemBaseName").CellValue(nRow) 'aka "System"
                sName = tdbSystems.Columns("Name").CellValue(nRow)
                Dim dv As DataView
                dv = New DataView(mdtSystems)
                ' The filter uses the table column System, which holds the same value that the
                ' grid shows under SystemBaseName.
                dv.RowFilter = "System = '" & OSUtility.modDBUtils.SQLFixup(sSystemBaseName) & "'"
                If dv.Count <= 1 Then
                    MsgBox(TL("The system cannot be deleted. At least one copy of each system needs to exist.\n\nYou can disable the system though."), , TL("Can't delete system"))
                    Exit Sub
                End If
                If MsgBox(TL("Do you want to delete system '%1'?", sName), MsgBoxStyle.YesNoCancel, TL("Delete system?")) = MsgBoxResult.Yes Then
                    Call DeleteSystem(sName, sSystemBaseName)

                    'Changes the selection in the grid so that DisplayParameters doesn't crash
                    moGridSystems.SelectRow(0)

                    'Redisplays the parameters
                    Call DisplayParameters()
                End If
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Copies one selected system under the first free name built from its base name plus a ":n"
    ''' suffix, then copies its parameter rows.
    ''' </summary>
    Private Sub cmdDuplicate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDuplicate.Click
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oDV As DataView
            Dim sName As String
            Dim sSystemBaseName As String
            Dim sSystemAndCopy As String
            Dim sDescription As String
            Dim bEnabled As Boolean
            Dim nRow As Integer
            Dim nCopy As Integer

            If tdbSystems.SelectedRows.Count > 1 Then
                MsgBox(TL("Select only 1 system, which you would to duplicate."), , TL("Too many systems selected"))
            ElseIf tdbSystems.SelectedRows.Count = 0 Then
                MsgBox(TL("Select a system, which you would to delete."), , TL("No system selected"))
            Else
                nRow = tdbSystems.SelectedRows(0)
                sSystemBaseName = tdbSystems.Columns("SystemBaseName").CellValue(nRow)
                bEnabled = tdbSystems.Columns("Enabled").CellValue(nRow)
                sName = tdbSystems.Columns("Name").CellValue(nRow)
                sDescription = tdbSystems.Columns("Description").CellValue(nRow)

                'Finds a valid index
                oDV = New DataView(mdtSystems)
                ' Tries the bare base name first, then ":1", ":2" and so on. With "RSI" and
                ' "RSI:1" taken, the loop tests "RSI", then "RSI:1", then "RSI:2"; the last one
                ' matches nothing, so it exits with sSystemAndCopy = "RSI:2".
                Do
                    sSystemAndCopy = sSystemBaseName & IIf(nCopy > 0, ":" & CStr(nCopy), "")
                    oDV.RowFilter = "Name = '" & OSUtility.modDBUtils.SQLFixup(sSystemAndCopy) & "'"
                    nCopy = nCopy + 1
                Loop While oDV.Count > 0

                ' The existing description is offered as the default; an empty or all-blank
                ' answer, including Cancel, aborts before anything is added.
                sDescription = InputBox(TL("Enter a description for the new system %1.", sSystemAndCopy), TL("Description for %1", sSystemAndCopy), sDescription)
                If Len(Trim(sDescription)) = 0 Then
                    Exit Sub
                End If
                Call DuplicateSystem(sName, sSystemAndCopy, sDescription)

                'Chose the new system
                moGridSystems.SelectRow(tdbSystems.RowCount - 1)

                'Redisplays the parameters
                Call DisplayParameters()
            End If
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Warns only when the user picks Forming bar while a higher timeframe is set; changes made by
    ''' code during Initialize are skipped through mbUISetProgrammatic.
    ''' </summary>
    Private Sub optUseFormingBar_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optFormingBar.CheckedChanged
        Dim sNativeInfo As String = String.Empty
        Try
            If mbUISetProgrammatic Then Return
            If Not optFormingBar.Checked Then Return

            If (mnTimeFrame > 0) Then
                MsgBox(TL("Forming bar option with a higher timeframe should not be used for strategy testing."), vbExclamation,
                    msUniqueID & " " & TL("Block"))
            End If

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Every selection change refilters the parameters grid to the newly selected system.
    ''' </summary>
    Private Sub moGridSystems_SelectionChanged() Handles moGridSystems.SelectionChanged
        Dim sNativeInfo As String = String.Empty
        Try

            Call DisplayParameters()

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the three flag checkboxes in step with the values in the current systems row.
    ''' </summary>
    Private Sub tdbSystems_Change(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbSystems.Change
        Dim sNativeInfo As String = String.Empty
        Try
            Call GetFlags()
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' A header click clears the row selection by passing -1 to SelectRow.
    ''' </summary>
    Private Sub tdbSystems_HeadClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbSystems.HeadClick
        Dim sNativeInfo As String = String.Empty
        Try
            ' Unsets the selection
            moGridSystems.SelectRow(-1)

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' In normal mode a typed value is checked against the DataTable column's type and reverted on
    ''' failure. In picker mode every edit is cancelled, and only the Enabled column forwards a
    ''' four-part path (Nothing, Nothing, system name, "Enabled") as a boolean field.
    ''' </summary>
    Private Sub tdbSystems_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbSystems.BeforeColUpdate
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sColumn As String

            sColumn = e.Column.DataColumn.DataField
            If mdelAddParam Is Nothing Then
                If Not CGrid.ValidateGridData(e, mdtSystems.Columns(sColumn).DataType, tdbSystems.Columns(e.ColIndex).Text) Then
                    'reverts to the old value
                    tdbSystems.Columns(e.ColIndex).Text = e.OldValue
                End If
            Else
                e.Cancel = True
                If StrComp(e.Column.Name, "Enabled", vbTextCompare) = 0 Then
                    Dim sName As String
                    sName = tdbSystems.Columns("Name").Text
                    Call mdelAddParam(New String() {Nothing, Nothing, sName, "Enabled"}, enuFieldType.enuFieldTypeBoolean, True, -1, 0, 1)

                End If

            End If

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same validation as the systems grid; in picker mode the edit is cancelled and nothing is
    ''' forwarded.
    ''' </summary>
    Private Sub tdbParameters_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbParameters.BeforeColUpdate
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sColumn As String

            sColumn = e.Column.DataColumn.DataField
            If mdelAddParam Is Nothing Then
                If Not CGrid.ValidateGridData(e, mdtParameters.Columns(sColumn).DataType, tdbParameters.Columns(e.ColIndex).Text) Then
                    'reverts to the old value
                    tdbParameters.Columns(e.ColIndex).Text = e.OldValue
                End If
            Else
                e.Cancel = True
            End If

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Picker mode only, and only with exactly one system selected: it forwards a five-part path
    ''' ending in the parameter and "DefaultValue" as a single-precision field. A click below the
    ''' last row gives RowContaining &lt; 0 and is ignored.
    ''' </summary>
    Private Sub tdbParameters_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbParameters.MouseUp
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sName As String
            Dim sParam As String
            Dim nRow As Integer
            Dim saParams() As String

            If mdelAddParam Is Nothing Then Return
            If Me.tdbSystems.SelectedRows.Count <> 1 Then Return

            nRow = Me.tdbSystems.SelectedRows(0)
            sName = Me.tdbSystems.Columns("Name").CellValue(nRow)

            nRow = Me.tdbParameters.RowContaining(e.Y)
            If nRow < 0 Then Return
            ' The parameter is read from the grid's current row, not from the row under the mouse
            ' found above.
            sParam = Me.tdbParameters.Columns("Parameter").CellValue(Me.tdbParameters.Row)

            ReDim saParams(4)
            saParams(0) = Nothing
            saParams(1) = Nothing
            saParams(2) = sName
            saParams(3) = sParam
            saParams(4) = "DefaultValue"
            Call mdelAddParam(saParams, enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves all three direction buttons. In normal mode, if the clicked button is
    ''' unchecked, each button is set to True only when it is the sender and was unchecked, which
    ''' leaves the sender selected and the other two cleared. In picker mode it forwards a
    ''' three-part path ending in "SignalDirection" as a long field.
    ''' </summary>
    Private Sub optEnterBoth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optEnterBoth.Click, optEnterLongs.Click, optEnterShorts.Click
        Dim sNativeInfo As String = String.Empty
        Try
            Dim saParams() As String

            If mdelAddParam Is Nothing Then
                If Not CType(sender, RadioButton).Checked Then
                    optEnterLongs.Checked = Not optEnterLongs.Checked AndAlso sender Is optEnterLongs
                    optEnterShorts.Checked = Not optEnterShorts.Checked AndAlso sender Is optEnterShorts
                    optEnterBoth.Checked = Not optEnterBoth.Checked AndAlso sender Is optEnterBoth
                End If
            Else
                ReDim saParams(2)
                saParams(0) = Nothing
                saParams(1) = Nothing
                saParams(2) = "SignalDirection"
                Call mdelAddParam(saParams, enuFieldType.enuFieldTypeLong, True, 0, CSignalsBase.enumAcceptableSignals.enuBoth, 1)
            End If

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Saves both grid layouts to the INI section named by msUniqueID and then drops the delegate
    ''' reference; it is meant to be called once, when the host closes.
    ''' </summary>
    Public Sub Terminate()
        Dim oINI As OSUtility.CIni

        ' Nothing is saved if Initialize never ran or was given an empty path or ID.
        If (Len(msPath) > 0) And (Len(msUniqueID) > 0) Then
            oINI = New OSUtility.CIni(msPath, msUniqueID)

            Call CGrid.SaveGrid(oINI, tdbSystems)
            Call OSUtility.CGrid.SaveGrid(oINI, tdbParameters)

            'Call the Dispose to release the resources hold in the grids. Fix a memory leak.
            oINI.Dispose()
            oINI = Nothing
        End If

        mdelAddParam = Nothing
    End Sub

    ''' <summary>
    ''' Order matters here. The fields come first because TranslateForm and the handlers read them,
    ''' InitGrids builds moGridSystems before InitData uses it, and mbEnableAlignTimeframes is set
    ''' before InitTimeFrame reads it. mbUISetProgrammatic stays True throughout so that the radio
    ''' button changes made here raise no warning.
    ''' </summary>
    Public Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal bConfirmationDisplay As Boolean,
        ByVal dtSystems As DataTable, ByVal dtParameters As DataTable, ByVal sSymbol As String, ByVal nTimeFrame As Integer,
    ByVal bEnableAlignTimeframes As Boolean,
        ByVal bHigherTimeframesFromOutside As Boolean,
    ByVal nHigherTimeframesMethod As EldeLin.enuHigherTimeframesMethod,
        ByVal oStopNBar As EldeLin.CStopBase, ByVal oStopNPP As EldeLin.CStopBase, ByVal bReversingSignals As Boolean,
        ByVal nOptimizeBy As EldeLin.enuCalculationType,
    ByVal nAcceptableSignals As EldeLin.CSignalsBase.enumAcceptableSignals,
    ByVal delAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter
)
        mdelAddParam = delAddParam
        msPath = sPath
        mbConfirmationDisplay = bConfirmationDisplay
        msUniqueID = sUniqueID

        mdtSystems = dtSystems
        mdtParameters = dtParameters

        txtSymbol.Text = sSymbol
        mnTimeFrame = nTimeFrame
        mbHigherTimeframesFromOutside = bHigherTimeframesFromOutside

        ' The hand cursor marks the grids and direction buttons as clickable targets in picker
        ' mode.
        If mdelAddParam IsNot Nothing Then
            tdbSystems.Cursor = Cursors.Hand
            tdbParameters.Cursor = Cursors.Hand
            optEnterLongs.Cursor = Cursors.Hand
            optEnterShorts.Cursor = Cursors.Hand
            optEnterBoth.Cursor = Cursors.Hand
        End If

        mbUISetProgrammatic = True

        ' InitData ends by selecting row 0, which can trigger DisplayParameters; msUniqueID is
        ' already set above, so that call is not skipped.
        Call InitGrids(sPath, bConfirmationDisplay)
        Call InitData(bConfirmationDisplay)
        Call ctlOptimization.Initialize(oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy, mdelAddParam)

        Call TranslateForm()

        mbEnableAlignTimeframes = bEnableAlignTimeframes
        ' The three method buttons are checked from the incoming enum, so a value outside the
        ' three leaves all of them unchecked; GetValues then reports enuUseCurrentBar.
        If bEnableAlignTimeframes Then
            optAlignHigherTimeframes.Checked = (nHigherTimeframesMethod = enuHigherTimeframesMethod.enuAlign)
            optUsePreviousFullBar.Checked = (nHigherTimeframesMethod = enuHigherTimeframesMethod.enuUsePreviousBar)
            optFormingBar.Checked = (nHigherTimeframesMethod = enuHigherTimeframesMethod.enuUseCurrentBar)
        Else 'Hide this part of the UI
            ' The layout is collapsed by shrinking the confirmation frame to end just above the
            ' hidden higher-timeframes frame. The optimization placeholder and the signals frame
            ' are then moved up, each 5 pixels below the item above, and the child control is
            ' refitted.
            optFormingBar.Checked = True
            fraConfirmation.Height = fraHigherTimeframes.Top + 5
            lblctlOptimization.Top = fraConfirmation.Top + fraConfirmation.Height + 5
            Call ctlOptimization.SetControlSize(lblctlOptimization)
            fraEnterTrades.Top = lblctlOptimization.Top + lblctlOptimization.Height + 5
            ' All three method buttons end unchecked here, so GetValues falls back to
            ' enuUseCurrentBar.
            optAlignHigherTimeframes.Checked = False
            optUsePreviousFullBar.Checked = False
            optFormingBar.Checked = False
        End If
        fraHigherTimeframes.Visible = bEnableAlignTimeframes

        ' bEnforceChecks is False so the method loaded above is not overwritten by the Align
        ' default for higher timeframes.
        Call InitTimeFrame(nTimeFrame, False)


        chkForce.Visible = Not bConfirmationDisplay
        ' With Force hidden, Optimize moves into its place so that no gap is left.
        If bConfirmationDisplay Then
            chkOptimize.Left = chkForce.Left
        End If

        If Not goSecurity.AuthorizedRunAdvancedStrategies() Then
            cmdAdvanced.Enabled = False
        End If

        ' Any other value leaves whatever direction button the designer had checked.
        Select Case nAcceptableSignals
            Case CSignalsBase.enumAcceptableSignals.enuBoth
                optEnterBoth.Checked = True
            Case CSignalsBase.enumAcceptableSignals.enuLongs
                optEnterLongs.Checked = True
            Case CSignalsBase.enumAcceptableSignals.enuShorts
                optEnterShorts.Checked = True
        End Select

        ' Picker mode disables every control that would edit data directly; the picker handlers
        ' above take over instead.
        If Not (mdelAddParam Is Nothing) Then
            chkEnable.Enabled = False
            chkForce.Enabled = False
            chkOptimize.Enabled = False
            cmdDelete.Enabled = False
            cmdDuplicate.Enabled = False
            cmdDefault.Enabled = False
            fraConfirmation.Enabled = False
            ctlOptimization.Enabled = False
        End If

        ' Only from here on do user actions on Forming bar trigger the higher-timeframe warning.
        mbUISetProgrammatic = False
    End Sub

    ''' <summary>
    ''' Text examples: 0 gives "Current", 2 gives "Current +2" and -1 gives "Current -1", because
    ''' the negative number carries its own sign. UpdateTimeframesMethodUI reads mnTimeFrame rather
    ''' than nTimeFrame, and both callers assign the field first.
    ''' </summary>
    Private Sub InitTimeFrame(ByVal nTimeFrame As Integer, ByVal bEnforceChecks As Boolean)
        If nTimeFrame = 0 Then
            txtTimeFrame.Text = TL("Current")
        ElseIf nTimeFrame > 0 Then
            txtTimeFrame.Text = TL("Current +%1", nTimeFrame)
        Else 'negative
            txtTimeFrame.Text = TL("Current %1", nTimeFrame)
        End If
        If mbEnableAlignTimeframes Then
            Call UpdateTimeframesMethodUI(bEnforceChecks)
        End If
    End Sub
    ''' <summary>
    ''' With mnTimeFrame 0 and no outside higher timeframes, Align and Previous bar are disabled,
    ''' and a checked one is replaced by Forming bar. Its warning does not fire then, since it needs
    ''' mnTimeFrame &gt; 0. With mnTimeFrame 2 and bEnforceChecks True, Align becomes checked.
    ''' </summary>
    Private Sub UpdateTimeframesMethodUI(ByVal bEnforceChecks As Boolean)
        Dim bEnable As Boolean
        'Only enabled when higher timeframes are involved
        bEnable = (mnTimeFrame > 0) OrElse mbHigherTimeframesFromOutside
        optAlignHigherTimeframes.Enabled = bEnable
        optUsePreviousFullBar.Enabled = bEnable
        If bEnable = False Then
            If optAlignHigherTimeframes.Checked OrElse optUsePreviousFullBar.Checked Then
                optFormingBar.Checked = True

            End If
        Else
            If (bEnforceChecks = True) AndAlso (mnTimeFrame > 0) Then
                'Default for higher timeframes (unless loading data)
                optAlignHigherTimeframes.Checked = True
            End If
        End If

    End Sub
    ''' <summary>
    ''' Default column widths go to LoadGrid, which can replace them with widths saved in the INI
    ''' section msUniqueID. The CGrid wrappers are created only after the layout is loaded.
    ''' </summary>
    Private Sub InitGrids(ByVal sPath As String, ByVal bConfirmationDisplay As Boolean)
        Dim oINI As OSUtility.CIni
        Dim saWidthsSystems() As Integer
        Dim saWidthsParameters() As Integer

        oINI = New OSUtility.CIni(sPath, msUniqueID)

        ReDim saWidthsSystems(5)
        saWidthsSystems(0) = 42
        saWidthsSystems(1) = 42
        saWidthsSystems(2) = 42
        saWidthsSystems(3) = 55
        saWidthsSystems(4) = 1
        saWidthsSystems(5) = 40

        ReDim saWidthsParameters(5)
        saWidthsParameters(0) = 130
        saWidthsParameters(1) = 32
        saWidthsParameters(2) = 32
        saWidthsParameters(3) = 32
        saWidthsParameters(4) = 32
        saWidthsParameters(5) = 40

        OSUtility.CGrid.InitGrid(tdbSystems)
        OSUtility.CGrid.InitGrid(tdbParameters)

        CGrid.LoadGrid(oINI, tdbSystems, saWidthsSystems)
        OSUtility.CGrid.LoadGrid(oINI, tdbParameters, saWidthsParameters)

        oINI.Dispose()
        oINI = Nothing

        ' The systems grid allows extended multi-selection, which is why the handlers check that
        ' exactly one row is selected before acting on it.
        moGridSystems = New CGrid(tdbSystems, CGrid.enuMultiSelect.enuMultiSelectExtended, True)
        moGridParameters = New CGrid(tdbParameters, CGrid.enuMultiSelect.enuMultiSelectSimple, False)

        ' Name and Description can't be edited in the grid because Name is the key that links
        ' parameter rows; the base name column stays hidden.
        tdbSystems.Splits(0).DisplayColumns("Name").Locked = True
        tdbSystems.Splits(0).DisplayColumns("Description").Locked = True
        tdbSystems.Splits(0).DisplayColumns("SystemBaseName").Visible = False
        tdbParameters.Splits(0).DisplayColumns("Parameter").Locked = True

        tdbSystems.Splits(0).DisplayColumns("Force").Visible = Not bConfirmationDisplay
    End Sub

    ''' <summary>
    ''' Binds both grids through views rather than the tables so that parameter filtering leaves the
    ''' caller's tables unfiltered. In confirmation mode Enabled is also set to a descending sort,
    ''' and Name is set ascending in both modes.
    ''' </summary>
    Private Sub InitData(ByVal bConfirmationDisplay As Boolean)
        mdvSystems = New DataView(mdtSystems)
        tdbSystems.SetDataBinding(mdvSystems, "", True)
        If bConfirmationDisplay Then
            tdbSystems.Splits(0).DisplayColumns("Enabled").DataColumn.SortDirection = C1.Win.C1TrueDBGrid.SortDirEnum.Descending
        End If
        tdbSystems.Splits(0).DisplayColumns("Name").DataColumn.SortDirection = C1.Win.C1TrueDBGrid.SortDirEnum.Ascending

        mdvParameters = New DataView(mdtParameters)
        tdbParameters.SetDataBinding(mdvParameters, "", True)

        ' Selecting the first system makes the parameters grid start on that system instead of
        ' empty.
        moGridSystems.SelectRow(0)
    End Sub

    ''' <summary>
    ''' The symbol is trimmed, so spaces alone count as blank. The method falls back to
    ''' enuUseCurrentBar when neither Align nor Previous bar is checked, and the direction falls
    ''' back to enuBoth when no button is checked.
    ''' </summary>
    Public Sub GetValues(ByRef sSymbol As String, ByRef nTimeFrame As Integer,
    ByRef nHigherTimeframesMethod As EldeLin.enuHigherTimeframesMethod,
        ByVal oStopNBar As EldeLin.CStopBase, ByVal oStopNPP As EldeLin.CStopBase, ByRef bReversingSignals As Boolean,
        ByRef nOptimizeBy As EldeLin.enuCalculationType, ByRef nAcceptableSignals As EldeLin.CSignalsBase.enumAcceptableSignals)
        sSymbol = Trim(txtSymbol.Text)
        nTimeFrame = mnTimeFrame
        If optAlignHigherTimeframes.Checked Then
            nHigherTimeframesMethod = EldeLin.enuHigherTimeframesMethod.enuAlign
        ElseIf optUsePreviousFullBar.Checked Then
            nHigherTimeframesMethod = EldeLin.enuHigherTimeframesMethod.enuUsePreviousBar
        Else
            nHigherTimeframesMethod = EldeLin.enuHigherTimeframesMethod.enuUseCurrentBar
        End If
        Call ctlOptimization.GetValues(oStopNBar, oStopNPP, bReversingSignals, nOptimizeBy)
        Select Case True
            Case optEnterBoth.Checked
                nAcceptableSignals = EldeLin.CSignalsBase.enumAcceptableSignals.enuBoth
            Case optEnterLongs.Checked
                nAcceptableSignals = EldeLin.CSignalsBase.enumAcceptableSignals.enuLongs
            Case optEnterShorts.Checked
                nAcceptableSignals = EldeLin.CSignalsBase.enumAcceptableSignals.enuShorts
            Case Else
                nAcceptableSignals = EldeLin.CSignalsBase.enumAcceptableSignals.enuBoth
        End Select

    End Sub

    ''' <summary>
    ''' Only the optimization settings are validated; the grids are checked per cell as they are
    ''' edited.
    ''' </summary>
    Friend Function ValidateInput() As Boolean
        ValidateInput = ctlOptimization.ValidateInput()
    End Function

    ''' <summary>
    ''' With exactly one system selected, the parameters view is filtered to that system's Name and
    ''' the flags are refreshed. Otherwise it is filtered to an empty Name, which hides every row
    ''' whose Name is filled in.
    ''' </summary>
    Private Sub DisplayParameters()
        Dim nRow As Integer

        If Len(msUniqueID) = 0 Then Exit Sub

        If (tdbSystems.SelectedRows.Count = 1) Then
            nRow = tdbSystems.SelectedRows(0)
            mdvParameters.RowFilter = "Name='" & OSUtility.modDBUtils.SQLFixup(tdbSystems.Columns("Name").CellText(nRow)) & "'"
            Call GetFlags()
        Else
            mdvParameters.RowFilter = "Name=''"
        End If
        ' Defaults needs a single selection and is kept off in picker mode, even though Initialize
        ' disabled it already.
        cmdDefault.Enabled = ((tdbSystems.SelectedRows.Count = 1) AndAlso (mdelAddParam Is Nothing))
    End Sub

    ''' <summary>
    ''' It leaves the checkboxes unchanged when nothing is selected, the index is outside the
    ''' split's rows, or the row is hidden. With several rows selected it reflects only the first
    ''' one.
    ''' </summary>
    Private Sub GetFlags()
        Dim nRow As Integer

        If tdbSystems.SelectedRows.Count <= 0 Then Exit Sub
        nRow = tdbSystems.SelectedRows(0)
        If (nRow < 0) Or (nRow >= tdbSystems.Splits(0).Rows.Count) Then Exit Sub ' Number is otob
        If tdbSystems.Splits(0).Rows(nRow).Visible = False Then Exit Sub

        chkEnable.Checked = CBool(tdbSystems.Columns("Enabled").CellText(nRow))
        chkOptimize.Checked = CBool(tdbSystems.Columns("Optimize").CellText(nRow))
        chkForce.Checked = CBool(tdbSystems.Columns("Force").CellText(nRow))
    End Sub

    ''' <summary>
    ''' Rebuilds one system's parameter rows from a fresh object created from its base definition in
    ''' gcolAllSystems. The loop keeps deleting item 0 while the filtered view is non-empty, because
    ''' each delete removes that row from the view.
    ''' </summary>
    Private Sub ResetParameters(ByVal sName As String, ByVal sSystemBaseName As String)
        Dim oSystem As EldeLin.CSystemBase
        Dim oRowView As DataRowView
        Dim nParam As Integer

        oSystem = CVotingEngineLib.CreateSystemObject(gcolAllSystems(sSystemBaseName))

        mdvParameters.RowFilter = "Name='" & OSUtility.modDBUtils.SQLFixup(sName) & "'"
        Do While mdvParameters.Count > 0
            Call mdvParameters(0).Delete()
        Loop
        ' Parameters of enum or boolean type get no row; every other type gets one row keyed by
        ' the parameter's index, with DefaultValue taken from ParameterFixedValue.
        For nParam = 0 To oSystem.NumParameters - 1
            If (oSystem.ParameterType(nParam) <> enuParamType.enuParamTypeEnum) And (oSystem.ParameterType(nParam) <> enuParamType.enuParamTypeBoolean) Then 'Those are not Short/Long Dahl/TeaLeaf
                oRowView = mdvParameters.AddNew
                oRowView("Name") = sName
                oRowView("Parameter") = nParam
                oRowView("ParameterName") = oSystem.ParameterName(nParam)
                oRowView("Optimize") = oSystem.ParameterOptimized(nParam)
                oRowView("MinValue") = oSystem.ParameterMinValue(nParam)
                oRowView("MaxValue") = oSystem.ParameterMaxValue(nParam)
                oRowView("Increment") = oSystem.ParameterIncrementValue(nParam)
                oRowView("DefaultValue") = oSystem.ParameterFixedValue(nParam)

                ' After this loop mdvParameters stays filtered to sName, which matches the system
                ' that is still selected.
                oRowView.EndEdit()
            End If
        Next nParam

    End Sub

    ''' <summary>
    ''' Removes a system only when exactly one row has that Name, then deletes its parameter rows in
    ''' the same loop-until-empty way as ResetParameters. The parameters filter is left on the
    ''' deleted name until cmdDelete_Click reselects a row.
    ''' </summary>
    Private Sub DeleteSystem(ByVal sName As String, ByVal sSystemBaseName As String)
        Dim dv As DataView

        dv = New DataView(mdtSystems)
        dv.RowFilter = "Name = '" & OSUtility.modDBUtils.SQLFixup(sName) & "'"
        If dv.Count = 1 Then
            dv(0).Delete()

            mdvParameters.RowFilter = "Name = '" & OSUtility.modDBUtils.SQLFixup(sName) & "'"
            Do While mdvParameters.Count > 0
                mdvParameters.Delete(0)
            Loop
        End If
    End Sub


    ''' <summary>
    ''' Copies System, Enabled, Optimize and Force from the first row named sName, so a row with
    ''' that name must exist. Description comes from the caller, and the new row gets sNewName.
    ''' </summary>
    Private Sub DuplicateSystem(ByVal sName As String, ByVal sNewName As String, ByVal sNewDescription As String)
        Dim dvSystems As DataView
        Dim dvParameters As DataView
        Dim oRV As DataRowView
        Dim nRow As Integer

        dvSystems = New DataView(mdtSystems)
        dvParameters = New DataView(mdtParameters)

        dvSystems.RowFilter = "[Name] = '" & OSUtility.modDBUtils.SQLFixup(sName) & "'"
        oRV = dvSystems.AddNew()
        oRV.Item("Name") = sNewName
        oRV.Item("System") = dvSystems(0).Item("System")
        oRV.Item("Description") = sNewDescription
        oRV.Item("Enabled") = dvSystems(0).Item("Enabled")
        oRV.Item("Optimize") = dvSystems(0).Item("Optimize")
        oRV.Item("Force") = dvSystems(0).Item("Force")
        oRV.EndEdit()

        dvParameters.RowFilter = "[Name] = '" & OSUtility.modDBUtils.SQLFixup(sName) & "'"
        ' The For bound is fixed before any rows are added. Each copy carries sNewName, so after
        ' EndEdit it no longer matches the filter and the indexes of the source rows are
        ' unchanged.
        For nRow = 0 To dvParameters.Count - 1
            oRV = dvParameters.AddNew
            oRV.Item("Name") = sNewName
            oRV.Item("Parameter") = dvParameters(nRow).Item("Parameter")
            oRV.Item("ParameterName") = dvParameters(nRow).Item("ParameterName")
            oRV.Item("Optimize") = dvParameters(nRow).Item("Optimize")
            oRV.Item("MinValue") = dvParameters(nRow).Item("MinValue")
            oRV.Item("MaxValue") = dvParameters(nRow).Item("MaxValue")
            oRV.Item("Increment") = dvParameters(nRow).Item("Increment")
            oRV.Item("DefaultValue") = dvParameters(nRow).Item("DefaultValue")
            oRV.EndEdit()
        Next nRow
    End Sub

End Class
