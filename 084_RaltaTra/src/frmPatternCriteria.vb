' Lets the user choose which patterns and subpatterns feed a pattern criteria, along with
' timeframe, direction, power level and bars back, and edits the caller's CPatternSettings array
' in place. Initialize must run first. It stores that array in matPatterns, snapshots the editable
' fields into matPatternsCopy for Restore, fills the controls and builds the main pattern grid.
' Each grid shows a name-sorted DataView over a DataTable rebuilt from matPatterns, and hidden
' Index, SubIndex and Code columns map a grid row back to its array slot and subpattern key; grid
' edits flow back through the AfterUpdate handlers. Selecting one main pattern rebuilds the
' subpattern grid, and closing with OK validates the inputs before saving the grid layout and form
' position to the ini file.
Option Strict On
Option Explicit On

Imports EldeLin

Partial Friend Class frmPatternCriteria
	''' <summary>
	''' Ini file path used by Initialize and by the Closing handler; when it is Nothing or empty,
	''' closing skips saving the grid layout and form position.
	''' </summary>
	Private msSettingsPath As String
	''' <summary>
	''' Power level last applied by UpdateUI.
	''' </summary>
	Private mnPatternPower As EldeLin.enuPatternPower
	''' <summary>
	''' True only while UpdateUI writes the power checkboxes, so ChangePower ignores the
	''' CheckedChanged events those writes raise instead of re-entering UpdateUI.
	''' </summary>
	Private mbUser As Boolean
	
	''' <summary>
	''' CGrid wrappers around tdbPatterns and tdbSubPatterns, created in InitPatternsGrid;
	''' WithEvents binds their SelectionChanged events to the handlers below.
	''' </summary>
	Private WithEvents moGridPatterns As OSUtility.CGrid
	Private WithEvents moGridSubPatterns As OSUtility.CGrid
	
	''' <summary>
	''' Rebuilt from matPatterns on every display call; rows keep insertion order, so a row's
	''' position in mdtSubPatterns equals its SubIndex value.
	''' </summary>
	Private mdtPatterns As DataTable
	Private mdtSubPatterns As DataTable
	Private mdtStatistics As DataTable
    Private mdvStatistics As DataView
    Private mdsStatistics As DataSet

    ''' <summary>
    ''' Both views sort by Pattern, so grid row numbers are positions in the sorted view and not in
    ''' the table; code maps them back through the Index or SubIndex column.
    ''' </summary>
    Private mdvSubPatterns As DataView
	Private mdvPatterns As DataView
	
	''' <summary>
	''' Timeframes offered in cmbTimeframe and the one Initialize preselects.
	''' </summary>
	Private moTimeframes As IList(Of OSUtility.CPeriod)
	Private moTimeframe As OSUtility.CPeriod
	''' <summary>
	''' matPatterns is the caller's array, edited in place; matPatternsCopy holds new objects
	''' carrying the Enabled, DisplayInFL and PatternTerm values taken in Initialize, which
	''' cmdRestore reads back.
	''' </summary>
	Private matPatterns() As CPatternSettings
	Private matPatternsCopy() As CPatternSettings
	
	''' <summary>
	''' Keyed by subpattern Name; each value holds one stats entry per term, tested against the
	''' threshold boxes in cmdApply_Click.
	''' </summary>
	Private mcolPatternStatResults As SortedList(Of String, TypePatternStatResults())
	''' <summary>
	''' Pairs one term with its statistics; cmdApply_Click reads only mtStats.
	''' </summary>
	Private Structure TypePatternStatResults
		Friend mtStats As TypePatternTermStatResults
		Friend mnTerm As EldeLin.enuTerm
	End Structure
	
	''' <summary>
	''' Compared in cmdApply_Click: mnNumPatterns against Min #, mfPPT against Min PPT, mfHR against
	''' Min HR, mfAPR against Min APR and mfWDD against Max ADD; mnTotBIT is not tested there.
	''' </summary>
	Private Structure TypePatternTermStatResults
		Friend mnNumPatterns As Integer
		Friend mfPPT As Double
		Friend mfHR As Double
		Friend mnTotBIT As Double
		Friend mfAPR As Double
		Friend mfWDD As Double
	End Structure

    Public Sub New()
        InitializeComponent()
    End Sub
	
	''' <summary>
	''' Handles CheckedChanged of both All Enabled boxes, so it also runs when code changes Checked.
	''' The main box sets bEnabled on every pattern; the subpattern box sets every subpattern of
	''' every pattern, not only the shown one, to the box state, with DisplayInFL True and
	''' PatternTerm set to enuPatternTermSML.
	''' </summary>
	Private Sub chkEnableAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAllMainPatterns.CheckedChanged, chkAllSubpatterns.CheckedChanged
		Dim sMessage As String = ""
        Try
            Dim nRowMainPattern As Integer = -1
            Dim nRowSubPattern As Integer = -1

            For i As Integer = 0 To matPatterns.Length - 1
                If sender Is chkAllMainPatterns Then
                    matPatterns(i).bEnabled = chkAllMainPatterns.Checked
                End If
                If sender Is chkAllSubpatterns Then
                    For Each oSubPattern As CSubPatternSettings In matPatterns(i).colSubPatterns.Values
                        matPatterns(i).colSubPatterns.Item(oSubPattern.PatternCode).Enabled = chkAllSubpatterns.Checked
                        matPatterns(i).colSubPatterns.Item(oSubPattern.PatternCode).DisplayInFL = True
                        matPatterns(i).colSubPatterns.Item(oSubPattern.PatternCode).PatternTerm = CPatternPlotManager.enuPatternTerm.enuPatternTermSML
                    Next
                End If
            Next

            ' Selected row numbers are read before the rebuild because DisplayPatternsDataInGrid
            ' rebinds the grid to a new view; reapplying them afterwards reaches the same items,
            ' since the sort by name does not change.
            If tdbPatterns.SelectedRows.Count > 0 Then
                nRowMainPattern = tdbPatterns.SelectedRows(0)
            End If
            If tdbSubPatterns.SelectedRows.Count > 0 Then
                nRowSubPattern = tdbSubPatterns.SelectedRows(0)
            End If

            DisplayPatternsDataInGrid()
            ' Called directly so the subpattern grid follows the main selection after the rebind;
            ' DisplaySubPatternsDataInGrid rebuilds its table only when the selected pattern index
            ' differs from the one it already shows.
            moGridPatterns_SelectionChanged()
            If nRowMainPattern >= 0 Then
                moGridPatterns.SelectRow(nRowMainPattern)
            End If
            If nRowSubPattern >= 0 Then
                moGridSubPatterns.SelectRow(nRowSubPattern)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    ''' <summary>
    ''' Disables enabled subpatterns whose statistics fail the thresholds typed in the text boxes;
    ''' an empty box means no limit. Validation runs first, and any bad value shows a message and
    ''' leaves all settings untouched.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Dim sMessage As String = ""
        Try
            Dim oPatternSettings As CPatternSettings
            Dim oSubPatternSettings As CSubPatternSettings
            Dim atStats() As TypePatternStatResults
            Dim nTermIdx As Integer
            Dim bFilter As Boolean
            Dim nRowMainPattern As Integer = -1
            Dim nRowSubPattern As Integer = -1

            ' Min #, Min HR and Max ADD must be non-negative, while Min PPT and Min APR may be
            ' negative.
            If txtMinNum.Text.Length > 0 Then
                If Not IsNumeric(txtMinNum.Text) OrElse CInt(txtMinNum.Text) < 0 Then
                    MsgBox(modLocalize.TL("The 'Min #' needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid Min # value"))
                    Exit Sub
                End If
            End If
            If txtMinPPT.Text.Length > 0 Then
                If Not IsNumeric(txtMinPPT.Text) Then
                    MsgBox(modLocalize.TL("The 'Min PPT' needs to be a numeric value!"), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid 'Min PPT' value"))
                    Exit Sub
                End If
            End If
            If txtMinHR.Text.Length > 0 Then
                If Not IsNumeric(txtMinHR.Text) OrElse CSng(txtMinHR.Text) < 0 Then
                    MsgBox(modLocalize.TL("The 'Min HR' needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid 'Min HR' value"))
                    Exit Sub
                End If
            End If
            If txtMinAPR.Text.Length > 0 Then
                If Not IsNumeric(txtMinAPR.Text) Then
                    MsgBox(modLocalize.TL("The 'Min APR' needs to be a numeric value!"), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid 'Min APR' value"))
                    Exit Sub
                End If
            End If
            If txtMaxADD.Text.Length > 0 Then
                If Not IsNumeric(txtMaxADD.Text) OrElse CSng(txtMaxADD.Text) < 0 Then
                    MsgBox(modLocalize.TL("The 'Max ADD needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid 'Max ADD' value"))
                    Exit Sub
                End If
            End If

            ' Only subpatterns that are enabled and belong to an enabled main pattern are
            ' examined, so Apply can clear Enabled but never sets it on a disabled entry.
            For Each oPatternSettings In matPatterns
                With oPatternSettings
                    If .bEnabled Then
                        For Each oSubPatternSettings In .colSubPatterns.Values
                            If oSubPatternSettings.Enabled Then
                                If mcolPatternStatResults.ContainsKey(oSubPatternSettings.Name) Then
                                    atStats = mcolPatternStatResults.Item(oSubPatternSettings.Name)
                                    ' bFilter is reset for each term entry, and the value left
                                    ' after the loop decides Enabled, so the outcome of the last
                                    ' entry in atStats is the one applied.
                                    For nTermIdx = 0 To atStats.Length - 1
                                        bFilter = False
                                        ' With Filter All cleared, an entry with zero patterns is
                                        ' not tested and leaves bFilter False; with it checked
                                        ' every entry is tested, so zero patterns fails any Min #
                                        ' above zero.
                                        If chkFilterAll.Checked Or (Not chkFilterAll.Checked And atStats(nTermIdx).mtStats.mnNumPatterns <> 0) Then
                                            If txtMinNum.Text.ToString.Length > 0 Then
                                                ' Tests stop at the first failing threshold.
                                                ' Example: Min # 5 with mnNumPatterns 3 gives 3 < 5,
                                                ' so bFilter becomes True and the remaining limits
                                                ' are skipped.
                                                bFilter = atStats(nTermIdx).mtStats.mnNumPatterns < CInt(txtMinNum.Text.ToString)
                                            End If
                                            If Not bFilter AndAlso txtMinPPT.Text.ToString.Length > 0 Then
                                                bFilter = atStats(nTermIdx).mtStats.mfPPT < CSng(txtMinPPT.Text.ToString)
                                            End If
                                            If Not bFilter AndAlso txtMinHR.Text.ToString.Length > 0 Then
                                                bFilter = atStats(nTermIdx).mtStats.mfHR < CSng(txtMinHR.Text.ToString)
                                            End If
                                            If Not bFilter AndAlso txtMinAPR.Text.ToString.Length > 0 Then
                                                bFilter = atStats(nTermIdx).mtStats.mfAPR < CSng(txtMinAPR.Text.ToString)
                                            End If
                                            If Not bFilter AndAlso txtMaxADD.Text.ToString.Length > 0 Then
                                                ' Max ADD is an upper limit: with Max ADD 10, an
                                                ' mfWDD of 12.5 gives 12.5 > 10 and the subpattern
                                                ' is filtered.
                                                bFilter = atStats(nTermIdx).mtStats.mfWDD > CSng(txtMaxADD.Text.ToString)
                                            End If
                                        End If
                                    Next
                                    .colSubPatterns.Item(oSubPatternSettings.PatternCode).Enabled = Not bFilter
                                Else
                                    ' A subpattern with no statistics entry is disabled when
                                    ' Filter All is checked and stays enabled otherwise.
                                    .colSubPatterns.Item(oSubPatternSettings.PatternCode).Enabled = Not chkFilterAll.Checked
                                End If
                            End If
                        Next
                    End If
                End With
            Next

            If tdbPatterns.SelectedRows.Count > 0 Then
                nRowMainPattern = tdbPatterns.SelectedRows(0)
            End If
            If tdbSubPatterns.SelectedRows.Count > 0 Then
                nRowSubPattern = tdbSubPatterns.SelectedRows(0)
            End If

            DisplayPatternsDataInGrid()
            moGridPatterns_SelectionChanged()
            If nRowMainPattern >= 0 Then
                moGridPatterns.SelectRow(nRowMainPattern)
            End If
            If nRowSubPattern >= 0 Then
                moGridSubPatterns.SelectRow(nRowSubPattern)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    ''' <summary>
    ''' Puts back the Enabled, DisplayInFL and PatternTerm values captured by Initialize, matching
    ''' main patterns by array position and subpatterns by PatternCode. It therefore needs
    ''' matPatterns to still hold the same patterns and codes as when the snapshot was taken, then
    ''' rebuilds the grids and restores the selection as the other buttons do.
    ''' </summary>
    Private Sub cmdRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRestore.Click
        Dim sMessage As String = ""
        Try
            Dim nRowMainPattern As Integer = -1
            Dim nRowSubPattern As Integer = -1

            For i As Integer = 0 To matPatterns.Length - 1
                matPatterns(i).bEnabled = matPatternsCopy(i).bEnabled
                For Each oSubPattern As CSubPatternSettings In matPatterns(i).colSubPatterns.Values
                    matPatterns(i).colSubPatterns.Item(oSubPattern.PatternCode).Enabled = matPatternsCopy(i).colSubPatterns.Item(oSubPattern.PatternCode).Enabled
                    matPatterns(i).colSubPatterns.Item(oSubPattern.PatternCode).DisplayInFL = matPatternsCopy(i).colSubPatterns.Item(oSubPattern.PatternCode).DisplayInFL
                    matPatterns(i).colSubPatterns.Item(oSubPattern.PatternCode).PatternTerm = matPatternsCopy(i).colSubPatterns.Item(oSubPattern.PatternCode).PatternTerm
                Next
            Next

            If tdbPatterns.SelectedRows.Count > 0 Then
                nRowMainPattern = tdbPatterns.SelectedRows(0)
            End If
            If tdbSubPatterns.SelectedRows.Count > 0 Then
                nRowSubPattern = tdbSubPatterns.SelectedRows(0)
            End If

            DisplayPatternsDataInGrid()
            moGridPatterns_SelectionChanged()
            If nRowMainPattern >= 0 Then
                moGridPatterns.SelectRow(nRowMainPattern)
            End If
            If nRowSubPattern >= 0 Then
                moGridSubPatterns.SelectRow(nRowSubPattern)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    ''' <summary>
    ''' Me.Close raises the Closing handler, so the DialogResult checks below still apply.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sMessage As String = ""
        Try
            Me.Close()
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on every close, but only an OK result is validated; any failed check sets e.Cancel so
    ''' the form stays open. Layout and position are saved only after an accepted OK close, never on
    ''' any other result.
    ''' </summary>
    Private Sub frmPatterns_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Dim sMessage As String = ""
        Try
            Dim oIni As OSUtility.CIni
            Dim oTimeFrame As OSUtility.CPeriod
            Dim nDirection As EldeLin.CysaTro.enuMSDirection
            Dim eTerm As EldeLin.CysaTro.enuMSTerm
            Dim ePatternPower As EldeLin.enuPatternPower
            Dim nBarsBack As Short
            Dim atPatterns() As CPatternSettings

            If Not Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If

            ' A non-numeric entry is rejected with its own message before GetSettings runs.
            If Not IsNumeric(txtBarsBack.Text) Then
                MsgBox(modLocalize.TL("The bars back needs to be a numeric value!"), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid barsk back value"))
                e.Cancel = True
                Exit Sub
            End If
            ' The bars back and the pattern list returned here must be positive and non-empty for
            ' the close to go ahead.
            GetSettings(oTimeFrame, nDirection, ePatternPower, eTerm, nBarsBack, atPatterns)
            If nBarsBack <= 0 Then
                MsgBox(modLocalize.TL("The bars back must pe a positive numeric value!"), MsgBoxStyle.Exclamation, modLocalize.TL("Invalid barsk back value"))
                e.Cancel = True
                Exit Sub
            ElseIf atPatterns Is Nothing OrElse atPatterns.Length = 0 Then
                MsgBox(modLocalize.TL("Please select at least one pattern for the criteria!"), MsgBoxStyle.Exclamation, modLocalize.TL("No Patterns Selected"))
                e.Cancel = True
                Exit Sub
            End If

            ' Without a settings path the close still succeeds; only the layout save is skipped.
            If msSettingsPath Is Nothing OrElse msSettingsPath = String.Empty Then
                Exit Sub
            End If

            oIni = New OSUtility.CIni(msSettingsPath, "Ini")

            OSUtility.CGrid.SaveGrid(oIni, Me.tdbPatterns)
            OSUtility.CGrid.SaveGrid(oIni, Me.tdbSubPatterns)
            oIni.SaveFormPosition(Me)

            oIni.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the Enabled column of every main pattern row back into matPatterns after a grid edit.
    ''' </summary>
    Private Sub tdbPatterns_AfterUpdate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tdbPatterns.AfterUpdate
        Dim sMessage As String = ""
        Try
            UpdatePatternsTab()
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    ''' <summary>
    ''' Copies every subpattern row back into matPatterns after a grid edit.
    ''' </summary>
    Private Sub tdbSubPatterns_AfterUpdate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tdbSubPatterns.AfterUpdate
        Dim sMessage As String = ""
        Try
            UpdateSubPatterns()
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    ''' <summary>
    ''' A main pattern index is passed only when exactly one row is selected; none or several gives
    ''' -1, which empties the subpattern grid. The selected view row is mapped to its matPatterns
    ''' slot through the Index column because the view is sorted.
    ''' </summary>
    Private Sub moGridPatterns_SelectionChanged() Handles moGridPatterns.SelectionChanged
        Dim sMessage As String = ""
        Try
            Dim nIndex As Integer

            If tdbPatterns.SelectedRows.Count = 1 Then
                nIndex = CInt(mdvPatterns(tdbPatterns.SelectedRows(0)).Item("Index"))
            Else
                nIndex = -1
            End If

            DisplaySubPatternsDataInGrid(nIndex)
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    Private Sub moGridSubPatterns_SelectionChanged() Handles moGridSubPatterns.SelectionChanged
        Dim sMessage As String = ""
        Try
            If tdbSubPatterns.SelectedRows.Count >= 1 Then
                Dim nIndex As Integer = tdbSubPatterns.SelectedRows(0)
                ' SubIndex is the table row position, so it indexes mdtSubPatterns.Rows directly
                ' whatever the view sort; an empty cell value ends the handler without touching
                ' the term boxes.
                Dim sIndex As String = CStr(tdbSubPatterns.Columns("SubIndex").CellValue(tdbSubPatterns.SelectedRows(0)))
                If sIndex.Length = 0 Then
                    Exit Sub
                End If
                nIndex = CInt(sIndex)
                ' The term checkboxes mirror the first selected row only; the range check guards
                ' against an index beyond the current table.
                If nIndex >= 0 AndAlso nIndex < mdtSubPatterns.Rows.Count Then
                    chkShort.Checked = CBool(mdtSubPatterns.Rows(nIndex).Item("Short"))
                    chkMedium.Checked = CBool(mdtSubPatterns.Rows(nIndex).Item("Medium"))
                    chkLong.Checked = CBool(mdtSubPatterns.Rows(nIndex).Item("Long"))
                End If
            End If
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    ''' <summary>
    ''' Only chkAllSubpatterns writes its Checked value into Enabled of the selected subpattern
    ''' rows. Both checkboxes also raise CheckedChanged, handled by chkEnableAll_Click, so one click
    ''' runs both handlers.
    ''' </summary>
    Private Sub chkEnabled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAllMainPatterns.Click, chkAllSubpatterns.Click
        Dim sMessage As String = ""
        Try
            If sender Is chkAllSubpatterns Then
                ' UpdateCheckboxInRow then pushes the whole subpattern table into matPatterns.
                UpdateCheckboxInRow("Enabled", chkAllSubpatterns.Checked)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub


    ''' <summary>
    ''' Each term checkbox writes its state into the matching column of every selected subpattern
    ''' row, and from there into matPatterns.
    ''' </summary>
    Private Sub chkShort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShort.Click
        Dim sMessage As String = ""
        Try
            UpdateCheckboxInRow("Short", chkShort.Checked)
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    Private Sub chkMedium_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMedium.Click
        Dim sMessage As String = ""
        Try
            UpdateCheckboxInRow("Medium", chkMedium.Checked)
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    Private Sub chkLong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLong.Click
        Dim sMessage As String = ""
        Try
            UpdateCheckboxInRow("Long", chkLong.Checked)
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each power box passes its own level whether it was checked or cleared, so clearing box 4
    ''' reapplies level 4 and leaves box 4 checked.
    ''' </summary>
    Private Sub chkPower1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPower1.CheckedChanged
        Dim sMessage As String = ""
        Try
            ChangePower(EldeLin.enuPatternPower.enuPatternPower1)
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    Private Sub chkPower2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPower2.CheckedChanged
        Dim sMessage As String = ""
        Try
            ChangePower(EldeLin.enuPatternPower.enuPatternPower2)
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    Private Sub chkPower3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPower3.CheckedChanged
        Dim sMessage As String = ""
        Try
            ChangePower(EldeLin.enuPatternPower.enuPatternPower3)
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    Private Sub chkPower4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPower4.CheckedChanged
        Dim sMessage As String = ""
        Try
            ChangePower(EldeLin.enuPatternPower.enuPatternPower4)
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    Private Sub chkPower5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPower5.CheckedChanged
        Dim sMessage As String = ""
        Try
            ChangePower(EldeLin.enuPatternPower.enuPatternPower5)
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMessage)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMessage, True)
        End Try
    End Sub

    ''' <summary>
    ''' Skips events raised while UpdateUI is setting the boxes, which keeps the five handlers from
    ''' recursing into each other.
    ''' </summary>
    Private Sub ChangePower(ByVal nPatternPower As EldeLin.enuPatternPower)
        If Not mbUser Then
            UpdateUI(nPatternPower)
        End If
    End Sub

    ''' <summary>
    ''' Checks the chosen level's box and every higher-numbered box, and clears the lower ones.
    ''' Example: level 3 leaves boxes 1 and 2 cleared and 3, 4 and 5 checked, while level 1 checks
    ''' all five. Each line ORs in the previous box, so the order of the assignments matters.
    ''' </summary>
    Private Sub UpdateUI(ByVal nPatternPower As EldeLin.enuPatternPower)
        mnPatternPower = nPatternPower
        Try
            ' The Finally clears mbUser even if a checkbox assignment throws, so later clicks are
            ' not ignored.
            mbUser = True
            chkPower1.Checked = (nPatternPower = EldeLin.enuPatternPower.enuPatternPower1)
            chkPower2.Checked = (nPatternPower = EldeLin.enuPatternPower.enuPatternPower2) Or chkPower1.Checked
            chkPower3.Checked = (nPatternPower = EldeLin.enuPatternPower.enuPatternPower3) Or chkPower2.Checked
            chkPower4.Checked = (nPatternPower = EldeLin.enuPatternPower.enuPatternPower4) Or chkPower3.Checked
            chkPower5.Checked = (nPatternPower = EldeLin.enuPatternPower.enuPatternPower5) Or chkPower4.Checked
        Finally
            mbUser = False
        End Try
        chkPower5.Refresh()
        chkPower4.Refresh()
        chkPower3.Refresh()
        chkPower2.Refresh()
        chkPower1.Refresh()
    End Sub

    ''' <summary>
    ''' Must be called before the form is shown, since every handler reads matPatterns. The ini
    ''' object is opened for this call only and disposed once the grid layout is loaded.
    ''' </summary>
    Friend Sub Initialize(ByVal sSettingsPath As String, ByVal oTimeframes As IList(Of OSUtility.CPeriod), _
                                    ByVal oCurrentTimeframe As OSUtility.CPeriod, ByVal atPatterns() As CPatternSettings, _
                                    ByVal nDirection As EldeLin.CysaTro.enuMSDirection, ByVal nStrength As EldeLin.enuPatternPower, _
                                    ByVal nTerm As EldeLin.CysaTro.enuMSTerm, ByVal nBarsBack As Integer)
        Dim oIni As OSUtility.CIni = New OSUtility.CIni(sSettingsPath, "Ini")
        Dim objScreenBounds As Rectangle
		
		moTimeframes = oTimeframes
        moTimeframe = oCurrentTimeframe

        matPatterns = atPatterns
        msSettingsPath = sSettingsPath
		objScreenBounds = Screen.GetBounds(Me)

        'copy patterns into copy array
        ReDim matPatternsCopy(matPatterns.Length - 1)
        ' New CSubPatternSettings objects hold the values, so later edits to matPatterns do not
        ' reach the snapshot; only the fields cmdRestore reads are copied.
        For i As Integer = 0 To matPatterns.Length - 1
            matPatternsCopy(i) = New CPatternSettings
            matPatternsCopy(i).bEnabled = matPatterns(i).bEnabled
            For Each oPatternSubSettings As CSubPatternSettings In matPatterns(i).colSubPatterns.Values
                matPatternsCopy(i).colSubPatterns.Add(oPatternSubSettings.PatternCode, New CSubPatternSettings)
                matPatternsCopy(i).colSubPatterns.Item(oPatternSubSettings.PatternCode).Enabled = matPatterns(i).colSubPatterns.Item(oPatternSubSettings.PatternCode).Enabled
                matPatternsCopy(i).colSubPatterns.Item(oPatternSubSettings.PatternCode).DisplayInFL = matPatterns(i).colSubPatterns.Item(oPatternSubSettings.PatternCode).DisplayInFL
                matPatternsCopy(i).colSubPatterns.Item(oPatternSubSettings.PatternCode).PatternTerm = matPatterns(i).colSubPatterns.Item(oPatternSubSettings.PatternCode).PatternTerm
            Next
        Next

        cmbTimeframe.Items.Clear()
        ' When several timeframes match the current one's periodicity and compression, the last
        ' match stays selected; with no match the first item is chosen.
        For i As Integer = 0 To moTimeframes.Count - 1
            cmbTimeframe.Items.Add(New OSUtility.modAppUtils.ListItem(moTimeframes.Item(i), moTimeframes.Item(i).DescriptionTL))
            If moTimeframe IsNot Nothing Then
                If moTimeframe.Periodicity = moTimeframes.Item(i).Periodicity AndAlso moTimeframe.Compression = moTimeframes.Item(i).Compression Then
                    cmbTimeframe.SelectedIndex = i
                End If
            End If
        Next
        If cmbTimeframe.SelectedIndex < 0 Then cmbTimeframe.SelectedIndex = 0

		' A direction that is neither Long nor Short leaves both options cleared.
		optDirectionLong.Checked = (nDirection = EldeLin.CysaTro.enuMSDirection.[Long])
		optDirectionShort.Checked = (nDirection = EldeLin.CysaTro.enuMSDirection.[Short])
		' mbUser is False at this point, so ChangePower reaches UpdateUI, which sets the power
		' boxes and mnPatternPower.
		ChangePower(nStrength)

        txtBarsBack.Text = nBarsBack.ToString
		
		' The screen's top-left corner and the form's current size are passed as the fallback
		' position and size.
		oIni.RestoreFormPosition(Me, New Point(objScreenBounds.X, objScreenBounds.Y), Me.Size)

		' The grids are set up from the ini before the first data binding.
		InitPatternsGrid(oIni)
		DisplayPatternsDataInGrid()
        oIni.Dispose()

        ' Remove visibility of subpattern term columns
        tdbSubPatterns.Splits(0).DisplayColumns("Short").Visible = False
        tdbSubPatterns.Splits(0).DisplayColumns("Medium").Visible = False
        tdbSubPatterns.Splits(0).DisplayColumns("Long").Visible = False

        ' DisplaySubPatternsDataInGrid shows these boxes and columns again when the selected
        ' pattern has bUseTerm set.
        chkShort.Visible = False
        chkMedium.Visible = False
        chkLong.Visible = False
    End Sub

    ''' <summary>
    ''' Returns the filter thresholds through the ByRef parameters only when goSecurity grants
    ''' AuthorizedCPRM4; an invalid or blank box, or no authorization, leaves the caller's value as
    ''' passed.
    ''' </summary>
    Friend Sub GetDisplaySettings(ByRef nMinPatterns As Integer, ByRef fMinPPT As Single, _
                                  ByRef fMinHR As Single, ByRef fMinAPR As Single, ByRef fMaxADD As Single, _
                                  ByRef bFilterAll As Boolean)
        If modPrilaVikMain.goSecurity.AuthorizedCPRM4 Then
            If IsNumeric(txtMinNum.Text) AndAlso CInt(txtMinNum.Text) >= 0 Then
                nMinPatterns = CInt(txtMinNum.Text)
            End If
            If IsNumeric(txtMinPPT.Text) Then
                fMinPPT = CSng(txtMinPPT.Text)
            End If
            If IsNumeric(txtMinHR.Text) AndAlso CSng(txtMinHR.Text) >= 0 Then
                fMinHR = CSng(txtMinHR.Text)
            End If
            If IsNumeric(txtMinAPR.Text) Then
                fMinAPR = CSng(txtMinAPR.Text)
            End If
            ' Max ADD is taken only when above zero, so an entry of 0 also leaves fMaxADD
            ' unchanged.
            If IsNumeric(txtMaxADD.Text) AndAlso CSng(txtMaxADD.Text) > 0 Then
                fMaxADD = CSng(txtMaxADD.Text)
            End If
            bFilterAll = chkFilterAll.Checked
        End If
    End Sub

    ''' <summary>
    ''' Finds the subpattern by main pattern name and subpattern Name and returns the Enabled flag
    ''' of the first match; names that match nothing give False.
    ''' </summary>
    Private Function IsPatternEnabled(ByVal sPattern As String, ByVal sSubPattern As String, ByVal nTerm As EldeLin.enuTerm) As Boolean
        Dim oPatternSettings As CPatternSettings
        Dim oSubPatternSettings As CSubPatternSettings

        For Each oPatternSettings In matPatterns
            If oPatternSettings.sName = sPattern Then
                For Each oSubPatternSettings In oPatternSettings.colSubPatterns.Values
                    If oSubPatternSettings.Name = sSubPattern Then
                        Return oSubPatternSettings.Enabled
                    End If
                Next
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Sets the localized captions and tooltips of the form.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = modLocalize.TL("Edit Pattern Settings")
        Me.cmdApply.Text = modLocalize.TL("&Apply")
        Me.cmdRestore.Text = modLocalize.TL("Restore")
        Me.chkAllMainPatterns.Text = modLocalize.TL("All Enabled")
        Me.chkAllSubpatterns.Text = modLocalize.TL("All Enabled")
        Me.ToolTip1.SetToolTip(Me.cmdApply, modLocalize.TL("Apply the filter to disable subpatterns."))
        Me.ToolTip1.SetToolTip(Me.cmdRestore, modLocalize.TL("Restore enabled patterns."))
        Me.ToolTip1.SetToolTip(Me.chkAllMainPatterns, modLocalize.TL("Enable all main patterns."))
        Me.ToolTip1.SetToolTip(Me.chkAllSubpatterns, modLocalize.TL("Enable all subpatterns."))
    End Sub

    ''' <summary>
    ''' The patterns grid uses simple multi-select and the subpatterns grid extended multi-select.
    ''' The helper columns Index, SubIndex, Code and Id are hidden, and Locked keeps the name and
    ''' helper columns from being edited; LoadGrid receives the ini and a width array for each grid.
    ''' </summary>
    Private Sub InitPatternsGrid(ByVal oIni As OSUtility.CIni)
        OSUtility.CGrid.InitGrid(tdbPatterns)
        moGridPatterns = New OSUtility.CGrid(tdbPatterns, OSUtility.CGrid.enuMultiSelect.enuMultiSelectSimple, False)
        tdbPatterns.Splits(0).DisplayColumns("Pattern").Locked = True
        tdbPatterns.Splits(0).DisplayColumns("Index").Locked = True
        tdbPatterns.Splits(0).DisplayColumns("Index").Visible = False
        tdbPatterns.Splits(0).DisplayColumns("Id").Visible = False
        OSUtility.CGrid.LoadGrid(oIni, Me.tdbPatterns, New Integer() {50, 120, 50, 50, 1, 1})

        OSUtility.CGrid.InitGrid(tdbSubPatterns)
        moGridSubPatterns = New OSUtility.CGrid(tdbSubPatterns, OSUtility.CGrid.enuMultiSelect.enuMultiSelectExtended, False)
        tdbSubPatterns.Splits(0).DisplayColumns("Pattern").Locked = True
        tdbSubPatterns.Splits(0).DisplayColumns("Index").Locked = True
        tdbSubPatterns.Splits(0).DisplayColumns("Code").Locked = True
        tdbSubPatterns.Splits(0).DisplayColumns("Index").Visible = False
        tdbSubPatterns.Splits(0).DisplayColumns("SubIndex").Visible = False
        tdbSubPatterns.Splits(0).DisplayColumns("Code").Visible = False
        tdbSubPatterns.Splits(0).DisplayColumns("Id").Visible = False
        OSUtility.CGrid.LoadGrid(oIni, Me.tdbSubPatterns, New Integer() {50, 25, 140, 50, 50, 50, 1, 1, 1, 1})
    End Sub

    ''' <summary>
    ''' Builds a fresh table from matPatterns instead of editing the bound one, binds a name-sorted
    ''' view, and only then disposes the old table and view, so the grid is never bound to disposed
    ''' objects. The current row is saved first, only when a table already existed, and set again
    ''' afterwards.
    ''' </summary>
    Private Sub DisplayPatternsDataInGrid()
        Dim dt As DataTable = mdtPatterns
        Dim dv As DataView = mdvPatterns
        Dim nIndex As Integer
        Dim nRow As Integer

        nRow = -1
        If Not mdtPatterns Is Nothing Then
            nRow = tdbPatterns.Row
        End If

        mdtPatterns = New DataTable
        mdvPatterns = New DataView(mdtPatterns)

        mdtPatterns.Columns.Add("Enabled", System.Type.GetType("System.Boolean"))
        mdtPatterns.Columns.Add("Pattern", System.Type.GetType("System.String"))
        ' Index holds the array position, so edits can be written back to matPatterns after
        ' sorting.
        mdtPatterns.Columns.Add("Index", System.Type.GetType("System.Int32"))
        mdtPatterns.Columns.Add("Id", System.Type.GetType("System.Int16"))

        mdtPatterns.BeginLoadData()

        For nIndex = 0 To matPatterns.Length - 1
            mdtPatterns.Rows.Add(New Object() {matPatterns(nIndex).bEnabled, matPatterns(nIndex).sName, nIndex, matPatterns(nIndex).nId})
        Next

        mdtPatterns.EndLoadData()

        mdvPatterns.Sort = "Pattern ASC"

        Me.tdbPatterns.SetDataBinding(Me.mdvPatterns, "", True)

        If dt IsNot Nothing Then dt.Dispose()
        If dv IsNot Nothing Then dv.Dispose()

        If nRow >= 0 Then
            Me.tdbPatterns.Row = nRow
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds only when the current table is missing, empty, or has a first row belonging to a
    ''' different main pattern; selecting the same pattern again keeps the existing table and row.
    ''' </summary>
    Private Sub DisplaySubPatternsDataInGrid(ByVal nIndex As Integer)
        Dim dt As DataTable = mdtSubPatterns
        Dim dv As DataView = mdvSubPatterns
        Dim oSubPatternSettings As CSubPatternSettings
        Dim i As Integer
        Dim nRow As Integer
        Dim bUseTerm As Boolean

        If Not (Not mdtSubPatterns Is Nothing AndAlso mdtSubPatterns.Rows.Count > 0 AndAlso CInt(mdtSubPatterns.Rows(0).Item("Index")) = nIndex) Then

            nRow = -1
            If Not mdtSubPatterns Is Nothing Then
                nRow = tdbSubPatterns.Row
            End If

            mdtSubPatterns = New DataTable
            mdvSubPatterns = New DataView(mdtSubPatterns)

            mdtSubPatterns.Columns.Add("Enabled", System.Type.GetType("System.Boolean"))
            mdtSubPatterns.Columns.Add("Pattern", System.Type.GetType("System.String"))
            mdtSubPatterns.Columns.Add("FL", System.Type.GetType("System.Boolean"))
            mdtSubPatterns.Columns.Add("Short", System.Type.GetType("System.Boolean"))
            mdtSubPatterns.Columns.Add("Medium", System.Type.GetType("System.Boolean"))
            mdtSubPatterns.Columns.Add("Long", System.Type.GetType("System.Boolean"))
            mdtSubPatterns.Columns.Add("Index", System.Type.GetType("System.Int32"))
            mdtSubPatterns.Columns.Add("SubIndex", System.Type.GetType("System.Int32"))
            mdtSubPatterns.Columns.Add("Code", System.Type.GetType("System.String"))
            mdtSubPatterns.Columns.Add("Id", System.Type.GetType("System.Int16"))

            ' With nIndex -1, bUseTerm stays False, the term columns are hidden and the table
            ' stays empty.
            If nIndex >= 0 Then
                bUseTerm = matPatterns(nIndex).bUseTerm
            End If

            tdbSubPatterns.Splits(0).DisplayColumns("Short").Visible = bUseTerm
            tdbSubPatterns.Splits(0).DisplayColumns("Medium").Visible = bUseTerm
            tdbSubPatterns.Splits(0).DisplayColumns("Long").Visible = bUseTerm

            chkShort.Visible = bUseTerm
            chkMedium.Visible = bUseTerm
            chkLong.Visible = bUseTerm

            If nIndex >= 0 Then
                mdtSubPatterns.BeginLoadData()

                i = 0
                For Each oSubPatternSettings In matPatterns(nIndex).colSubPatterns.Values
                    ' A pattern without bUseTerm fills all three term columns with True; otherwise
                    ' each column tests its bit in PatternTerm. Example: a PatternTerm holding the
                    ' Short and Long bits yields Short True, Medium False, Long True. The counter
                    ' i becomes SubIndex, the row's position in the unsorted table.
                    mdtSubPatterns.Rows.Add(New Object() {oSubPatternSettings.Enabled, oSubPatternSettings.Name, oSubPatternSettings.DisplayInFL, Not bUseTerm OrElse _
                                                          (oSubPatternSettings.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermShort) <> 0, _
                                                          Not bUseTerm OrElse (oSubPatternSettings.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) <> 0, _
                                                          Not bUseTerm OrElse (oSubPatternSettings.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermLong) <> 0, _
                                                          nIndex, i, oSubPatternSettings.PatternCode, oSubPatternSettings.Id})
                    i = i + 1
                Next

                mdtSubPatterns.EndLoadData()
            End If

            mdvSubPatterns.Sort = "Pattern ASC"

            Me.tdbSubPatterns.SetDataBinding(Me.mdvSubPatterns, "", True)


            If dt IsNot Nothing Then dt.Dispose()
            If dv IsNot Nothing Then dv.Dispose()

            ' The old row is set again only if it still fits the new row count.
            If nRow >= 0 AndAlso nRow < tdbSubPatterns.RowCount Then
                Me.tdbSubPatterns.Row = nRow
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the Enabled column of every main pattern row to matPatterns through Index, showing
    ''' the busy cursor meanwhile.
    ''' </summary>
    Private Sub UpdatePatternsTab()
        Dim i As Integer, nIndex As Integer

        goMouse.Busy()

        For i = 0 To mdtPatterns.Rows.Count - 1
            nIndex = CInt(mdtPatterns.Rows(i).Item("Index"))
            matPatterns(nIndex).bEnabled = CBool(mdtPatterns.Rows(i).Item("Enabled"))
        Next i


        goMouse.Done()
    End Sub

    ''' <summary>
    ''' Writes every subpattern row back, finding the settings object by Index and by Code, which is
    ''' the key of colSubPatterns.
    ''' </summary>
    Private Sub UpdateSubPatterns()
        Dim i As Integer, nIndex As Integer
        Dim sCode As String
        Dim eTerm As CPatternPlotManager.enuPatternTerm

        goMouse.Busy()

        For i = 0 To mdtSubPatterns.Rows.Count - 1
            nIndex = CInt(mdtSubPatterns.Rows(i).Item("Index"))
            sCode = CStr(mdtSubPatterns.Rows(i).Item("Code"))
            matPatterns(nIndex).colSubPatterns.Item(sCode).Enabled = CBool(mdtSubPatterns.Rows(i).Item("Enabled"))
            matPatterns(nIndex).colSubPatterns.Item(sCode).DisplayInFL = CBool(mdtSubPatterns.Rows(i).Item("FL"))
            ' PatternTerm is rebuilt by adding, for each term column, its term value when checked
            ' or enuPatternTermOff when not. Term-less patterns show all three columns as True, so
            ' writing such a row stores Short plus Medium plus Long.
            eTerm = CType(OSUtility.modUtility.TIIf(CBool(mdtSubPatterns.Rows(i).Item("Short")), CPatternPlotManager.enuPatternTerm.enuPatternTermShort, CPatternPlotManager.enuPatternTerm.enuPatternTermOff) + _
                  OSUtility.modUtility.TIIf(CBool(mdtSubPatterns.Rows(i).Item("Medium")), CPatternPlotManager.enuPatternTerm.enuPatternTermMedium, CPatternPlotManager.enuPatternTerm.enuPatternTermOff) + _
                  OSUtility.modUtility.TIIf(CBool(mdtSubPatterns.Rows(i).Item("Long")), CPatternPlotManager.enuPatternTerm.enuPatternTermLong, CPatternPlotManager.enuPatternTerm.enuPatternTermOff), CPatternPlotManager.enuPatternTerm)
            matPatterns(nIndex).colSubPatterns.Item(sCode).PatternTerm = eTerm
        Next i

        goMouse.Done()
    End Sub

    ''' <summary>
    ''' SelectedRows holds grid row numbers, and the SubIndex cell of each gives the table row to
    ''' change. AcceptChanges commits the edits, then the whole table is copied into matPatterns.
    ''' Nothing happens before the first subpattern table exists.
    ''' </summary>
    Private Sub UpdateCheckboxInRow(ByVal sField As String, ByVal bChecked As Boolean)
        Dim nRow As Integer
        Dim nIndex As Integer

        If Not mdtSubPatterns Is Nothing Then
            For nRow = 0 To Me.tdbSubPatterns.SelectedRows.Count - 1
                nIndex = CInt(Me.tdbSubPatterns.Columns("SubIndex").CellValue(Me.tdbSubPatterns.SelectedRows(nRow)))
                mdtSubPatterns.Rows(nIndex).Item(sField) = bChecked
            Next
            mdtSubPatterns.AcceptChanges()
            UpdateSubPatterns()
        End If
    End Sub

    ''' <summary>
    ''' Builds letters in S, M, L order from the bits set in nTerm, or "(none)" when none is set.
    ''' Example: Short and Long set gives "SL".
    ''' </summary>
    Private Function TermToString(ByVal nTerm As CPatternPlotManager.enuPatternTerm) As String
        Dim sTerm As String = ""
        If ((nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermShort) = CPatternPlotManager.enuPatternTerm.enuPatternTermShort) Then
            sTerm = sTerm & "S"
        End If
        If ((nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) = CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) Then
            sTerm = sTerm & "M"
        End If
        If ((nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermLong) = CPatternPlotManager.enuPatternTerm.enuPatternTermLong) Then
            sTerm = sTerm & "L"
        End If
        If sTerm.Length = 0 Then
            sTerm = "(none)"
        End If
        Return sTerm
    End Function


    ''' <summary>
    ''' Walks every enum value from enuPatternTermOff to enuPatternTermSML and returns the first one
    ''' whose TermToString text matches sTerm ignoring case, so "sl" gives the value that prints
    ''' "SL". Text that matches nothing gives enuPatternTermSML.
    ''' </summary>
    Private Function StringToTerm(ByVal sTerm As String) As CPatternPlotManager.enuPatternTerm
        Dim nTerm As CPatternPlotManager.enuPatternTerm
        For nTerm = CPatternPlotManager.enuPatternTerm.enuPatternTermOff To CPatternPlotManager.enuPatternTerm.enuPatternTermSML
            If StrComp(TermToString(nTerm), sTerm, CompareMethod.Text) = 0 Then
                Return nTerm
            End If
        Next
        Return CPatternPlotManager.enuPatternTerm.enuPatternTermSML
    End Function

End Class
