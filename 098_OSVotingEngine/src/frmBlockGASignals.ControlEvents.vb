' Event handlers for the genetic-algorithm signals form, which run in one of two modes chosen by
' whether mdelAddParam is set. When it is Nothing, control changes enable their dependent fields
' and raise mbDirty and, where the sample window or inputs change, mbNeedNewSamples. When it is
' set, clicks and mouse-ups on the same controls instead report a named parameter through that
' delegate, and checkboxes are flipped back so their values stay as they were. The ctlAIEditor1
' events turn gene and input edits into moGA calls in a fixed order: back up the tables if no
' backup exists, read the long and short gene maps from the database at msPath, delete the
' affected rules, then replace inputs or change signals. Every handler catches exceptions through
' the same native-exception filter and logs them.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSGeneticAlgorithmSolver

Partial Friend Class frmBlockGASignals
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Wired to Click rather than CheckedChanged, so a programmatic change to Checked does not
    ''' reach it. A user click has already toggled the box by the time Click is raised.
    ''' </summary>
    Private Sub chkMinHits_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMinHits.Click
        Dim sMethodName As String = String.Empty

        Try
            ' Returns while mbInit is set, so values loaded into the form do not re-enable fields
            ' or report parameters.
            If mbInit Then
                Return
            End If

            ' Normal mode: the checkbox only gates its text field, for example unchecking it
            ' disables txtMinHits.
            If mdelAddParam Is Nothing Then
                txtMinHits.Enabled = chkMinHits.Checked
            Else
                ' Parameter mode: the click is used to pick the parameter, so the toggle it just
                ' made is undone and the stored value stays the same.
                CType(sender, System.Windows.Forms.CheckBox).Checked = Not CType(sender, System.Windows.Forms.CheckBox).Checked
                ' Only the third element carries the parameter name. Every Boolean parameter in
                ' this file passes -1, 0, 1 as the last three arguments, and every Long or Single
                ' one passes 0, 0, 0.
                mdelAddParam(New String() {Nothing, Nothing, "ReqMinHits"}, enuFieldType.enuFieldTypeBoolean, False, -1, 0, 1)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            ' The When filter runs before the stack unwinds, so Marshal.GetExceptionPointers still
            ' describes the live exception. Only exceptions the filter accepts are logged here;
            ' the rest keep propagating to the caller.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same two-mode pattern as chkMinHits_CheckedChanged, applied to txtMaxHits and the ReqMaxHits
    ''' parameter.
    ''' </summary>
    Private Sub chkMaxHits_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMaxHits.Click
        Dim sMethodName As String = String.Empty

        Try
            If mbInit Then
                Return
            End If

            If mdelAddParam Is Nothing Then
                txtMaxHits.Enabled = chkMaxHits.Checked
            Else
                CType(sender, System.Windows.Forms.CheckBox).Checked = Not CType(sender, System.Windows.Forms.CheckBox).Checked
                mdelAddParam(New String() {Nothing, Nothing, "ReqMaxHits"}, enuFieldType.enuFieldTypeBoolean, False, -1, 0, 1)
            End If


        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same two-mode pattern, gating txtMaxGenes and reporting MaxGenesEnabled.
    ''' </summary>
    Private Sub chkMaxGenesEnabled_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMaxGenesEnabled.Click
        Dim sMethodName As String = String.Empty

        Try
            If mbInit Then
                Return
            End If

            If mdelAddParam Is Nothing Then
                txtMaxGenes.Enabled = chkMaxGenesEnabled.Checked
            Else
                CType(sender, System.Windows.Forms.CheckBox).Checked = Not CType(sender, System.Windows.Forms.CheckBox).Checked
                mdelAddParam(New String() {Nothing, Nothing, "MaxGenesEnabled"}, enuFieldType.enuFieldTypeBoolean, False, -1, 0, 1)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same two-mode pattern, gating txtUniqueness and reporting ReqUniqueness.
    ''' </summary>
    Private Sub chkUniqueness_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUniqueness.Click
        Dim sMethodName As String = String.Empty

        Try
            If mbInit Then
                Return
            End If

            If mdelAddParam Is Nothing Then
                txtUniqueness.Enabled = chkUniqueness.Checked
            Else
                CType(sender, System.Windows.Forms.CheckBox).Checked = Not CType(sender, System.Windows.Forms.CheckBox).Checked
                mdelAddParam(New String() {Nothing, Nothing, "ReqUniqueness"}, enuFieldType.enuFieldTypeBoolean, False, -1, 0, 1)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Handles both radio buttons. Switching between them raises CheckedChanged on each, so this
    ''' runs twice per switch, and both runs read optCustomDate.Checked and end in the same state.
    ''' </summary>
    Private Sub optBacktest_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optBacktest.CheckedChanged, optCustomDate.CheckedChanged
        Dim sMethodName As String = String.Empty

        Try
            ' In parameter mode these options are reported by optBacktest_MouseUp instead, so no
            ' field or flag changes here.
            If Not mdelAddParam Is Nothing Then
                Return
            End If

            txtBarsPriorTo.Enabled = optCustomDate.Checked
            ' Only one date control is active: txtLastDate when mbWindows10 is True, otherwise
            ' tpLastDate. GenericUIEvent2 ignores the inactive one.
            If mbWindows10 = True Then
                txtLastDate.Enabled = optCustomDate.Checked
            Else
                tpLastDate.Enabled = optCustomDate.Checked
            End If

            ' Changing between backtest and custom date moves the sample window, so new samples
            ' are required as well as a save.
            mbDirty = True
            mbNeedNewSamples = True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub
    ''' <summary>
    ''' Handles both radio buttons. txtIterations is editable only while optMaxIter is the selected
    ''' option.
    ''' </summary>
    Private Sub optManual_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optManual.CheckedChanged, optMaxIter.CheckedChanged
        Dim sMethodName As String = String.Empty

        Try
            If Not mdelAddParam Is Nothing Then
                Return
            End If

            txtIterations.Enabled = optMaxIter.Checked

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)
        End Try
    End Sub
    ''' <summary>
    ''' Raises mbDirty only. Unlike GenericUIEvent2 it leaves mbNeedNewSamples untouched.
    ''' chkFrequencyDomain and chkCombineHits also raise Click, which GenericUIEvent3 handles in
    ''' parameter mode.
    ''' </summary>
    Private Sub GenericUIEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDiscretization.TextChanged, txtMinGenes.TextChanged, txtConsecutiveBars.TextChanged, optFilterAll.CheckedChanged, optFilterAny.CheckedChanged, chkDontCare.CheckedChanged, chkFrequencyDomain.CheckedChanged, chkCombineHits.CheckedChanged
        Dim sMethodName As String = String.Empty

        Try
            ' The dirty flag is set here only when no strategy-finder callback is set.
            If Not mdelAddParam Is Nothing Then
                Return
            End If

            'Set it here so we know it is a change in the UI. Also saves a ton of code lines to not
            'have to set this in each if then else statement.
            mbDirty = True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub

    ''' <summary>
    ''' Parameter-mode counterpart for chkFrequencyDomain and chkCombineHits. In normal mode it
    ''' returns at once and GenericUIEvent handles their CheckedChanged.
    ''' </summary>
    Private Sub GenericUIEvent3(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFrequencyDomain.Click, chkCombineHits.Click
        Dim sMethodName As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then
                Return
            End If

            ' Undoes the toggle the click made, as in chkMinHits_CheckedChanged, so reporting a
            ' parameter does not change the box.
            CType(sender, System.Windows.Forms.CheckBox).Checked = Not CType(sender, System.Windows.Forms.CheckBox).Checked
            Dim sParam() As String
            ' Select Case True picks the first Case whose test is True, so the parameter name
            ' comes from which checkbox raised the event.
            Select Case True
                Case sender Is chkFrequencyDomain
                    sParam = New String() {Nothing, Nothing, "FrequencyDomain"}
                Case sender Is chkCombineHits
                    sParam = New String() {Nothing, Nothing, "CombineHits"}
            End Select

            ' Unlike the other Boolean reports in this file, this call passes True as the third
            ' argument.
            mdelAddParam(sParam, enuFieldType.enuFieldTypeBoolean, True, -1, 0, 1)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub

    ''' <summary>
    ''' optDynamic.CheckedChanged is also handled by GenericUIEvent2, which sets the same two flags.
    ''' </summary>
    Private Sub optDynamic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optDynamic.CheckedChanged
        Dim sMethodName As String = String.Empty

        Try
            If Not mdelAddParam Is Nothing Then
                Return
            End If
            ' Forcing optCustomDate raises optBacktest_CheckedChanged, which enables
            ' txtBarsPriorTo and the active date control. Dynamic mode therefore always runs on a
            ' custom date.
            If optDynamic.Checked = True Then
                optCustomDate.Checked = True
            End If

            ' While dynamic is selected, optBacktest is disabled so the custom date cannot be
            ' switched back. lstDynamicStep is editable only in dynamic mode.
            optBacktest.Enabled = Not optDynamic.Checked
            lstDynamicStep.Enabled = optDynamic.Checked
            mbNeedNewSamples = True
            mbDirty = True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub
    ''' <summary>
    ''' Any edit to the bars-prior count, the last date or the dynamic option changes the sample
    ''' window, so it raises both mbDirty and mbNeedNewSamples.
    ''' </summary>
    Private Sub GenericUIEvent2(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBarsPriorTo.TextChanged, txtLastDate.TextChanged, tpLastDate.TextChanged, optDynamic.CheckedChanged
        Dim sMethodName As String = String.Empty

        Try

            If Not mdelAddParam Is Nothing Then
                Return
            End If

            ' Events from the inactive date control are ignored, for example tpLastDate on Windows
            ' 10. That control is disabled by optBacktest_CheckedChanged and its changes do not
            ' count as user edits.
            If mbWindows10 = True Then
                If sender Is tpLastDate Then
                    Exit Sub
                End If
            Else
                If sender Is txtLastDate Then
                    Exit Sub
                End If
            End If

            'Set it here so we know it is a change in the UI. Also saves a ton of code lines to not
            'have to set this in each if then else statement.
            mbDirty = True
            mbNeedNewSamples = True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub

    ''' <summary>
    ''' Deletes the Samples and Rules tables.
    ''' </summary>
    Private Sub ctlAIEditor1_DeleteKBs(ByVal bDeleteSamples As Boolean, ByVal bDeleteRules As Boolean) Handles ctlAIEditor1.DeleteKBs
        Dim sMethodName As String = String.Empty

        Try
            ' GetValues fills this collection with the editor's current genes, which DeleteKBs
            ' needs to know which knowledge bases to remove.
            Dim colGenes As Collection

            If bDeleteSamples Then
                moGA.DeleteSamples()
            End If

            If bDeleteRules Then
                ctlAIEditor1.GetValues(colGenes)
                moGA.DeleteKBs(colGenes, False)
                'Reset the infotables
                moGA.DeleteInfoTable(True)
                moGA.DeleteInfoTable(False)
            End If

            ' Whatever was deleted, the run is marked for rerun and mbReset is raised.
            ' CheckExistance then refreshes anything that depends on the deleted tables.
            chkRerun.Checked = True
            mbReset = True
            CheckExistance() 'In case we delete when the Audit form is open

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub

    ''' <summary>
    ''' Sets the bTrained boolean.
    ''' </summary>
    Private Sub ctlAIEditor1_IsTrained(ByRef bTrained As Boolean) Handles ctlAIEditor1.IsTrained
        ' Answers through the ByRef argument. When moGA is Nothing it returns without assigning,
        ' so bTrained keeps the value the editor passed in.
        Dim sMethodName As String = String.Empty

        Try
            Dim bLongTrained As Boolean
            Dim bShortTrained As Boolean
            Dim bCondTrained As Boolean

            If moGA Is Nothing Then
                Return
            End If

            moGA.CheckKBs(bLongTrained, bShortTrained, bCondTrained)
            ' Trained means at least one of the three knowledge bases reports trained, for example
            ' long trained with short and conditional untrained gives True.
            bTrained = (bLongTrained OrElse bShortTrained OrElse bCondTrained)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub

    ''' <summary>
    ''' Adds input(s) from the editor to the GA.
    ''' </summary>
    Private Sub ctlAIEditor1_AddInput(ByVal anInputs() As OSUtility.TypeInput) Handles ctlAIEditor1.AddInput
        ' Converts the editor's inputs into tracking objects and passes them to moGA.ReplaceInputs
        ' as additions, with nothing deleted.
        Dim sMethodName As String = String.Empty

        Try
            Dim nIdx As Integer
            Dim nStartDate As Date
            Dim oInput As CInputTracking
            Dim oInputs As Collections.Generic.SortedList(Of String, CInputTracking)

            oInputs = New SortedList(Of String, CInputTracking)
            ' Fixed start date passed to ReplaceInputs. The other input handlers use the same
            ' value for ReplaceInputs, ResetGridValues and ChangeGeneSignal.
            nStartDate = #1/1/1970#

            goMouse.Busy()

            'Backup the tables before resetting the values
            If moGA.BackupTableExists = False Then
                ' Runs only when no backup exists, so this handler never replaces a backup taken
                ' by an earlier edit.
                moGA.BackupTables(True, True, True)
            End If

            For nIdx = 0 To anInputs.Length - 1
                oInput = New CInputTracking(anInputs(nIdx))
                ' Zero-padded six-digit keys make the string order of the SortedList match array
                ' order, for example "000002" before "000010", where unpadded "10" would sort
                ' before "2". The order holds for indices up to 999999.
                oInputs.Add(Format(nIdx, "000000"), oInput)
            Next

            ' Every new input is added with signal type enuBoth. The two empty SortedLists mean no
            ' long or short genes are removed.
            moGA.ReplaceInputs(oInputs, Nothing, -1, -1, OSUtility.enuAISignalType.enuBoth, New SortedList(Of Integer, Integer), New SortedList(Of Integer, Integer), nStartDate)

            ' goMouse.Done is reached only when no exception was raised above.
            goMouse.Done()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub

    ''' <summary>
    ''' Deletes the rules of the given inputs and removes the inputs from the GA.
    ''' </summary>
    Private Sub ctlAIEditor1_DeleteInputs(ByVal anDeleteInput() As Integer) Handles ctlAIEditor1.DeleteInputs
        ' Turns input numbers into gene numbers through the stored gene maps, deletes those genes'
        ' rules on each side, then removes the genes through ReplaceInputs.
        Dim sMethodName As String = String.Empty

        Try
            Dim colLongDeleteInputs As SortedList(Of Integer, Integer) = New SortedList(Of Integer, Integer)
            Dim colShortDeleteInputs As SortedList(Of Integer, Integer) = New SortedList(Of Integer, Integer)
            Dim colLongGeneMap As SortedList(Of Integer, Integer)
            Dim colShortGeneMap As SortedList(Of Integer, Integer)
            Dim nGene As Integer
            Dim nIdx As Integer
            Dim nStartDate As Date
            Dim oConn As OSUtility.CADOConnection

            nStartDate = #1/1/1970#

            goMouse.Busy()

            'Backup the tables before resetting the values
            If moGA.BackupTableExists = False Then
                moGA.BackupTables(True, True, True)
            End If

            ' Opens the Jet database file at msPath only long enough to read the two gene maps.
            oConn = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            ' The Finally block disposes the connection even when GetGeneMapping throws. The maps
            ' read before the failure are then discarded as the exception leaves the method.
            Try
                oConn.Open()
                ' Each map has an input number as key and that input's gene number as value. The
                ' True call fills the long map and the False call the short map.
                colLongGeneMap = moGA.GetGeneMapping(oConn, True)
                colShortGeneMap = moGA.GetGeneMapping(oConn, False)
                oConn.Close()
            Finally
                If Not oConn Is Nothing Then
                    CType(oConn, IDisposable).Dispose()
                End If
            End Try

            ' An input missing from a map has no gene on that side and is skipped there. For
            ' example, input 5 mapped only in the long map to gene 3 adds key 3 to the long delete
            ' list alone.
            For nIdx = 0 To anDeleteInput.Length - 1
                If colLongGeneMap.ContainsKey(anDeleteInput(nIdx)) Then
                    nGene = colLongGeneMap(anDeleteInput(nIdx))
                    ' Keys are gene numbers, so a gene reached twice, for example through a
                    ' repeated input number, makes SortedList.Add throw ArgumentException.
                    colLongDeleteInputs.Add(nGene, nGene)
                End If
                If colShortGeneMap.ContainsKey(anDeleteInput(nIdx)) Then
                    nGene = colShortGeneMap(anDeleteInput(nIdx))
                    colShortDeleteInputs.Add(nGene, nGene)
                End If
            Next

            ' Rules are deleted before ReplaceInputs is called with the same delete lists, so the
            ' genes are dropped after their rules.
            moGA.DeleteRules(True, colLongDeleteInputs)
            moGA.DeleteRules(False, colShortDeleteInputs)
            ' The empty first list means nothing is added. The two delete lists carry the genes to
            ' remove from each side.
            moGA.ReplaceInputs(New SortedList(Of String, CInputTracking), Nothing, -1, -1, Nothing, colLongDeleteInputs, colShortDeleteInputs, nStartDate)

            goMouse.Done()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub

    ''' <summary>
    ''' Handles the user changing the name, signal type, or has no change for an input.
    ''' </summary>
    Private Sub ctlAIEditor1_EditInput(ByVal nInput As Integer, ByVal tInput As OSUtility.TypeInput, ByVal nSignalNew As OSUtility.enuAISignalType) Handles ctlAIEditor1.EditInput
        ' Rules and grid values for the edited input are cleared on each side where it has a gene,
        ' even when only the name changes. The signal type is changed only if it differs.
        Dim sMethodName As String = String.Empty

        Try
            Dim colLongGeneMap As SortedList(Of Integer, Integer)
            Dim colShortGeneMap As SortedList(Of Integer, Integer)
            Dim colLongMap As Collections.Generic.SortedList(Of Integer, Integer) = New SortedList(Of Integer, Integer)
            Dim colShortMap As Collections.Generic.SortedList(Of Integer, Integer) = New SortedList(Of Integer, Integer)
            Dim nStartDate As Date
            Dim oConn As OSUtility.CADOConnection
            Dim nSignalOld As OSUtility.enuAISignalType

            nStartDate = #1/1/1970#

            goMouse.Busy()

            'Backup the tables before resetting the values
            If moGA.BackupTableExists = False Then
                moGA.BackupTables(True, True, True)
            End If

            oConn = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            Try
                oConn.Open()
                colLongGeneMap = moGA.GetGeneMapping(oConn, True)
                colShortGeneMap = moGA.GetGeneMapping(oConn, False)
                oConn.Close()
            Finally
                If Not oConn Is Nothing Then
                    CType(oConn, IDisposable).Dispose()
                End If
            End Try

            ' For a long-side gene g, deletes the rules of g alone and resets its grid values from
            ' nStartDate.
            If colLongGeneMap.ContainsKey(nInput) Then
                colLongMap.Add(colLongGeneMap(nInput), colLongGeneMap(nInput))
                moGA.DeleteRules(True, colLongMap)
                moGA.ResetGridValues(True, colLongGeneMap(nInput), nStartDate)
            End If

            If colShortGeneMap.ContainsKey(nInput) Then
                colShortMap.Add(colShortGeneMap(nInput), colShortGeneMap(nInput))
                moGA.DeleteRules(False, colShortMap)
                moGA.ResetGridValues(False, colShortGeneMap(nInput), nStartDate)
            End If

            ' The old signal type comes from map membership: both maps gives enuBoth, one map
            ' gives that side. For example, an input found only in the short map gives enuShort.
            If colLongGeneMap.ContainsKey(nInput) AndAlso colShortGeneMap.ContainsKey(nInput) Then
                nSignalOld = OSUtility.enuAISignalType.enuBoth
            ElseIf colLongGeneMap.ContainsKey(nInput) Then
                nSignalOld = OSUtility.enuAISignalType.enuLong
            ElseIf colShortGeneMap.ContainsKey(nInput) Then
                nSignalOld = OSUtility.enuAISignalType.enuShort
            Else
                ' An input in neither map has no gene, and no rules were deleted above. The
                ' exception goes to the filtered Catch below, so goMouse.Done is not reached.
                Throw New ArgumentException("Adding a new input should not call this function")
            End If

            ' For example, old enuLong with new enuBoth calls ChangeGeneSignal, while an unchanged
            ' signal leaves the gene maps as they are.
            If nSignalOld <> nSignalNew Then
                'Changing the signal type
                moGA.ChangeGeneSignal(nInput, tInput, nSignalOld, nSignalNew, nStartDate)
            End If

            goMouse.Done()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub

    ''' <summary>
    ''' Runs when the editor's input list changes. It resizes the GA in automatic mode and refreshes
    ''' the Genes tab caption.
    ''' </summary>
    Private Sub ctlAIEditor1_AddNewInput(ByVal bSetDirtyFlag As Boolean) Handles ctlAIEditor1.AddNewInput
        Dim sMethodName As String = String.Empty

        Try
            Dim colGenes As Collection

            ctlAIEditor1.GetValues(colGenes)
            ' Uses And, so both operands are evaluated. Settings are rebuilt only when a GA exists
            ' and automatic mode is checked.
            If (Not moGA Is Nothing) And chkAutomatic.Checked Then
                ' The gene count is taken from the editor's collection. CShort throws
                ' OverflowException above 32767.
                moGA.Genes = CShort(colGenes.Count)
                ' InitializeSettings receives the editor's frequency-domain count, and
                ' InitSettings(True) then runs on the form.
                moGA.InitializeSettings(False, ctlAIEditor1.GetNumFDs())
                InitSettings(True)
            End If

            ' The tab caption shows the count from CountInputs for the current long/short view, for
            ' example "Genes (4)". It shows plain "Genes" when the list is empty.
            If colGenes.Count = 0 Then
                tabGenes.Text = String.Format("Genes")
            Else
                tabGenes.Text = String.Format("Genes ({0})", CountInputs(colGenes, optViewLong.Checked))
            End If
            ' The editor decides whether this change counts as a user edit. New samples are
            ' required either way, because the input set changed.
            If bSetDirtyFlag Then
                mbDirty = True
            End If
            mbNeedNewSamples = True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the Data Filters tab caption from the filter count, for example "Data Filters
    ''' (3)", or plain "Data Filters" when empty. Any filter change requires a save and new samples.
    ''' </summary>
    Private Sub ctlAIDataFilters1_AddNewInput() Handles ctlAIDataFilters1.AddNewInput
        Dim sMethodName As String = String.Empty

        Try
            Dim colFilters As Collection
            ctlAIDataFilters1.GetValues(colFilters)

            If colFilters.Count = 0 Then
                tabFilters.Text = String.Format("Data Filters")
            Else
                tabFilters.Text = String.Format("Data Filters ({0})", colFilters.Count)
            End If

            mbDirty = True
            mbNeedNewSamples = True

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub

    ''' <summary>
    ''' Parameter mode only: a mouse-up on the dynamic step list reports the Long parameter
    ''' DynamicInterval.
    ''' </summary>
    Private Sub lstDynamicStep_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstDynamicStep.MouseUp
        Dim sMethodName As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then
                Return
            End If
            mdelAddParam(New String() {Nothing, Nothing, "DynamicInterval"}, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub
    ''' <summary>
    ''' Both the dynamic and static radio buttons report the one Boolean parameter Dynamic. The
    ''' CheckedChanged handlers return early in this mode.
    ''' </summary>
    Private Sub optDynamic_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optDynamic.MouseUp, optStatic.MouseUp
        Dim sMethodName As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then
                Return
            End If
            mdelAddParam(New String() {Nothing, Nothing, "Dynamic"}, enuFieldType.enuFieldTypeBoolean, False, -1, 0, 1)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub
    ''' <summary>
    ''' Parameter mode only: a mouse-up on the bars-prior field reports the Long parameter
    ''' BarsPrior.
    ''' </summary>
    Private Sub txtBarsPriorTo_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtBarsPriorTo.MouseUp
        Dim sMethodName As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then
                Return
            End If
            mdelAddParam(New String() {Nothing, Nothing, "BarsPrior"}, enuFieldType.enuFieldTypeLong, False, 0, 0, 0)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub

    ''' <summary>
    ''' Both the backtest and custom-date radio buttons report the one Boolean parameter Backtest.
    ''' </summary>
    Private Sub optBacktest_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles optBacktest.MouseUp, optCustomDate.MouseUp
        Dim sMethodName As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then
                Return
            End If
            mdelAddParam(New String() {Nothing, Nothing, "Backtest"}, enuFieldType.enuFieldTypeBoolean, False, -1, 0, 1)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub

    ''' <summary>
    ''' Parameter mode only: a mouse-up on the profit field reports MinProfit as a Single.
    ''' </summary>
    Private Sub txtProfit_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtProfit.MouseUp
        Dim sMethodName As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then
                Return
            End If
            mdelAddParam(New String() {Nothing, Nothing, "MinProfit"}, enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sMethodName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMethodName, True)

        End Try
    End Sub

End Class
