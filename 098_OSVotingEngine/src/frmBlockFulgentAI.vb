' A settings dialog for per-profile expert enable flags, a signal rating, long and short filter
' formulas, index, volatility, benchmark and a train flag. Initialize builds the experts table,
' binds it to the grid and loads the profile list and every control from the caller's values.
' GetValues later copies the edited state back into ByRef parameters. The profile map and experts
' table are shared state set up by Initialize, so it must run before GetValues or any profile
' selection. The formula buttons save each edited formula as a filter script and recompile the
' strategy, deleting scripts that fail.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility

''' <summary>
''' Modal dialog: OK sets DialogResult before closing, so ShowDialog returns OK.
''' </summary>
Public Class frmBlockFulgentAI
    Private msStrategy As String
    Private msUniqueID As String
    ''' <summary>
    ''' Profile name mapped to its expert names; its key order drives both the list box and the row
    ''' order in the table.
    ''' </summary>
    Private mlistProfiles As SortedList(Of String, String())
    ''' <summary>
    ''' One row per non-empty expert per profile, with columns Enabled, Profile and Experts.
    ''' </summary>
    Private mdtExperts As DataTable
    ''' <summary>
    ''' View over mdtExperts that feeds the grid; its RowFilter limits the rows shown to the
    ''' selected profile.
    ''' </summary>
    Private mdvExperts As DataView

    ''' <summary>
    ''' Each call builds a new table and view, so rows from an earlier call are not kept.
    ''' </summary>
    Public Sub Initialize(ByVal sStrategy As String, ByVal sUniqueID As String, ByVal listProfiles As SortedList(Of String, String()), ByVal listEnabledExperts As SortedList(Of String, Boolean), ByVal sProfile As String, ByVal nSignalRating As CBlockFulgentAI.enuSignalRating,
                           ByVal sLongFilter As String, ByVal sShortFilter As String, ByVal sIndex As String, ByVal sVolatility As String, ByVal sBenchmark As String, ByVal bTrain As Boolean)
        Dim strError As String = String.Empty
        Try
            InitializeDataTable()
            InitGrid()
            BindDataTables()

            msStrategy = sStrategy
            msUniqueID = sUniqueID
            mlistProfiles = listProfiles
            lstProfiles.Items.Clear()
            mdtExperts.Clear()

            Dim rowNew As DataRowView
            Dim sProfileExpert As String
            Dim sProfileName As String
            For i As Integer = 0 To mlistProfiles.Count - 1
                sProfileName = mlistProfiles.Keys(i)
                lstProfiles.Items.Add(sProfileName)

                Dim asExperts As String() = mlistProfiles.Values(i)
                For Each sExpert In asExperts
                    ' Blank expert names get no row.
                    If sExpert.Length > 0 Then
                        ' The flag key joins profile and expert with an underscore, e.g. profile
                        ' "P1" and expert "Trend" give "P1_Trend"; experts missing from
                        ' listEnabledExperts start enabled.
                        sProfileExpert = sProfileName & "_" & sExpert
                        ' AddNew on the view followed by EndEdit commits the row into mdtExperts.
                        rowNew = mdvExperts.AddNew
                        If listEnabledExperts.ContainsKey(sProfileExpert) Then
                            rowNew("Enabled") = listEnabledExperts(sProfileExpert)
                        Else
                            rowNew("Enabled") = True
                        End If
                        rowNew("Profile") = sProfileName
                        rowNew("Experts") = sExpert
                        rowNew.EndEdit()
                    End If
                Next
            Next

            ' A change of selection raises SelectedIndexChanged, which filters the grid to this
            ' profile.
            lstProfiles.SelectedItem = sProfile
            ' Rating values outside the five handled cases fall back to the 65 option.
            Select Case nSignalRating
                Case CBlockFulgentAI.enuSignalRating.enu65
                    opt65.Checked = True
                Case CBlockFulgentAI.enuSignalRating.enu70
                    opt70.Checked = True
                Case CBlockFulgentAI.enuSignalRating.enu75
                    opt75.Checked = True
                Case CBlockFulgentAI.enuSignalRating.enu80
                    opt80.Checked = True
                Case CBlockFulgentAI.enuSignalRating.enu85
                    opt85.Checked = True
                Case Else
                    opt65.Checked = True
            End Select

            txtFilterLong.Text = sLongFilter
            txtFilterShort.Text = sShortFilter
            txtIndex.Text = sIndex
            txtVolatility.Text = sVolatility
            txtBenchmark.Text = sBenchmark

            chkTrain.Checked = bTrain
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strError, False)
        End Try
    End Sub

    Private Sub InitGrid()
        tdbExperts.Splits(0).DisplayColumns("Enabled").Locked = False
        tdbExperts.Splits(0).DisplayColumns("Profile").Locked = True
        tdbExperts.Splits(0).DisplayColumns("Profile").Visible = False
        tdbExperts.Splits(0).DisplayColumns("Experts").Locked = True
    End Sub

    Private Sub InitializeDataTable()
        mdtExperts = New DataTable
        mdtExperts.Columns.Add("Enabled", Type.GetType("System.Boolean"))
        mdtExperts.Columns.Add("Profile", Type.GetType("System.String"))
        mdtExperts.Columns.Add("Experts", Type.GetType("System.String"))
    End Sub

    Private Sub BindDataTables()
        mdvExperts = New DataView(mdtExperts)

        tdbExperts.SetDataBinding(mdvExperts, "", True)
    End Sub

    ''' <summary>
    ''' Works only on state set up by Initialize; the caller's listEnabledExperts is updated in
    ''' place, so entries for keys no longer in the table stay as they were.
    ''' </summary>
    Public Sub GetValues(ByRef sProfile As String, ByRef listEnabledExperts As SortedList(Of String, Boolean),
                         ByRef nSignalRating As CBlockFulgentAI.enuSignalRating,
                         ByRef sLongFilter As String, ByRef sShortFilter As String, ByRef sIndex As String, ByRef sVolatility As String, ByRef sBenchmark As String, ByRef bTrain As Boolean)
        Dim strError As String = String.Empty
        Try
            sProfile = lstProfiles.SelectedItem.ToString
            Dim sProfileExpert As String
            Dim rowData As DataRow
            For i As Integer = 0 To mlistProfiles.Count - 1
                Dim sProfileName As String = mlistProfiles.Keys(i)
                ' Reads every table row, not just the rows the filtered view shows, so flags for
                ' profiles that are not selected are written back too.
                For Each rowData In mdtExperts.Rows
                    sProfileExpert = CStr(rowData("Profile")) & "_" & CStr(rowData("Experts"))
                    ' Keys already in the list are updated, and missing keys are added.
                    If listEnabledExperts.ContainsKey(sProfileExpert) Then
                        listEnabledExperts(sProfileExpert) = rowData("Enabled")
                    Else
                        listEnabledExperts.Add(sProfileExpert, rowData("Enabled"))
                    End If
                Next
            Next

            ' Select Case True takes the first checked option; with none checked the rating falls
            ' back to 65.
            Select Case True
                Case opt65.Checked
                    nSignalRating = CBlockFulgentAI.enuSignalRating.enu65
                Case opt70.Checked
                    nSignalRating = CBlockFulgentAI.enuSignalRating.enu70
                Case opt75.Checked
                    nSignalRating = CBlockFulgentAI.enuSignalRating.enu75
                Case opt80.Checked
                    nSignalRating = CBlockFulgentAI.enuSignalRating.enu80
                Case opt85.Checked
                    nSignalRating = CBlockFulgentAI.enuSignalRating.enu85
                Case Else
                    nSignalRating = CBlockFulgentAI.enuSignalRating.enu65
            End Select

            sLongFilter = txtFilterLong.Text
            sShortFilter = txtFilterShort.Text
            ' Index, volatility and benchmark are trimmed; the two filter formulas are returned
            ' exactly as typed.
            sIndex = txtIndex.Text.Trim
            sVolatility = txtVolatility.Text.Trim
            sBenchmark = txtBenchmark.Text.Trim

            bTrain = chkTrain.Checked
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strError, False)
        End Try
    End Sub

#Region "Control Events"
    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        Dim strError As String = String.Empty
        Try
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strError, True)
        End Try
    End Sub

    Private Sub cmdFormula_Click(sender As Object, e As EventArgs) Handles cmdLongFormula.Click, cmdShortFormula.Click
        Dim strError As String = String.Empty
        Try
            ' One handler serves both buttons; which button raised the event decides whether the
            ' long or the short formula is edited.
            EditFormula(sender Is cmdLongFormula)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strError, True)
        End Try
    End Sub

    Private Sub EditFormula(ByVal bLong As Boolean)
        Dim frm As New OSVBA.frmFormulaBuilder
        Dim sName As String
        ' sName is used in the dialog title and as the script name suffix, e.g. strategy "S", ID
        ' "7", long gives ScriptNameFix("S_7_FulgentFilter") followed by "Long".
        sName = IIf(bLong, "Long", "Short")
        frm.Initialize(TL("Add " & sName & "Filter Formula"), Editor.Enums.UserType.EndUser)
        frm.ShowSaveToLibraryButton = False
        frm.ShowSymbolButton = False
        If bLong Then
            frm.FormulaText = txtFilterLong.Text
        Else
            frm.FormulaText = txtFilterShort.Text
        End If
        ' Text box and script change only when the builder returns OK; cancelling leaves both as
        ' they were.
        If frm.ShowDialog() = DialogResult.OK Then
            If bLong Then
                txtFilterLong.Text = frm.FormulaText
                ' The saved script body is "Return " plus the formula, e.g. formula "Close > Open"
                ' is saved as "Return Close > Open".
                OSVBA.CIDE.SaveScript(enumVBAScriptType.enuFilter, msStrategy, OSVBA.CIDE.ScriptNameFix(msStrategy & "_" & msUniqueID & "_FulgentFilter") & sName, "Return " & txtFilterLong.Text, True)
            Else
                txtFilterShort.Text = frm.FormulaText
                OSVBA.CIDE.SaveScript(enumVBAScriptType.enuFilter, msStrategy, OSVBA.CIDE.ScriptNameFix(msStrategy & "_" & msUniqueID & "_FulgentFilter") & sName, "Return " & txtFilterShort.Text, True)
            End If

            Dim strFailedFiles As String = Nothing
            ' Compile reports failures through strFailedFiles; a non-blank value means at least
            ' one script did not compile.
            OSVBA.CIDE.GetInstance.Compile(enuVBACompileProject.enuCompileStrategies, msStrategy, False, False, False, True, Date.MinValue, strFailedFiles)
            If Not strFailedFiles Is Nothing AndAlso strFailedFiles.Trim.Length > 0 Then
                Dim VBAErrorMsgs() As OSVBA.CIDE.VBAErrorMsg = OSVBA.CIDE.GetFailedFileVBAErrorMsg(strFailedFiles)
                ' Failing filter scripts for this strategy are deleted before the error text is
                ' shown to the user.
                OSVBA.CIDE.DeleteFailedScripts(VBAErrorMsgs, enumVBAScriptType.enuFilter, msStrategy)

                Dim strMsg = OSVBA.CIDE.ConvertErrorMsgIntoString(VBAErrorMsgs, False, True, "AI")
                MsgBox(TL("The filter has compiling errors: %1", vbCrLf & strMsg & vbCrLf), vbOKOnly + vbExclamation, TL("Compile error"))
            End If
        End If

        ' Disposed whether the builder returned OK or not.
        frm.Dispose()
    End Sub

    Private Sub lstProfiles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstProfiles.SelectedIndexChanged
        Dim strError As String = String.Empty
        Try
            Dim sProfile As String = lstProfiles.SelectedItem.ToString
            ' Ignores selections that are not keys of the profile map.
            If Not mlistProfiles.ContainsKey(sProfile) Then Exit Sub
            ' The name goes through SQLFixup before it is placed inside the quoted RowFilter
            ' literal; "P1" gives [Profile] = 'P1'.
            mdvExperts.RowFilter = "[Profile] = '" & SQLFixup(sProfile) & "'"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strError, True)
        End Try
    End Sub

#End Region
End Class
