' Shows one report in a Crystal Reports viewer and lets the user re-sort it with two list boxes.
' The caller must call Initialize before the form loads. Initialize stores the report type and the
' sort fields, fills lstSortFields, and only then attaches the list handlers. Each later change in
' either list runs DoSort, which rewrites the report's first sort field and direction and
' refreshes it. Load and Closing read and write the window state and position in an INI file,
' keyed by form name plus TranslateReportType, so each report type keeps its own layout.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports EldeLin

Public Class frmReport
    'used to reference the main Ini file information (DB string)
    Private INI_DB As String = "OT.otd"
    'used to reference the main Ini file information (which section of the Ini file to read data from)
    Private INI_TABLE As String = "INI"
    Private INI_ITEM_WINDOW_STATE As String = "WindowState"

    ''' <summary>
    ''' These match the indexes of lstDirection: index 0 sorts ascending, and any other index sorts
    ''' descending.
    ''' </summary>
    Private SORT_ASCENDING As Integer = 0
    Private SORT_DESCENDING As Integer = 1

    ''' <summary>
    ''' Built once per instance from the user application path and the INI_DB file name.
    ''' </summary>
    Private msINI_PATH As String = OSUtility.modAppUtils.UserAppPath & "\" & INI_DB

    ''' <summary>
    ''' Set in Initialize and used by Load and Closing for the INI key, so Initialize must run
    ''' before the form is shown; otherwise the key is built from the enum's default value.
    ''' </summary>
    Private mnReportType As enuReportTypes

    ''' <summary>
    ''' Keys are field names in the report's first table, and values are the display text. Because
    ''' lstSortFields is filled from Values in key order, a list index is also the SortedList index
    ''' that DoSort passes to GetKey.
    ''' </summary>
    Private mcolSortFields As SortedList

    Private Sub frmReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sErrorMsg As String = String.Empty

        Dim oIni As OSUtility.CIni
        Dim sFormKey As String
        Dim lWindowState As FormWindowState

        Try
            oIni = New OSUtility.CIni(msINI_PATH, INI_TABLE)

            sFormKey = Me.Name & "_" & TranslateReportType(mnReportType)

            ' Falls back to Maximized when nothing is saved. Only a saved Normal state restores
            ' the stored position and size; any other value maximizes the form.
            lWindowState = oIni.LoadData(sFormKey, "WindowState", FormWindowState.Maximized)

            If lWindowState = FormWindowState.Normal Then
                oIni.RestoreFormPosition(Me, sFormKey, Me.Location, Me.Size)
                oIni.Dispose()
                Me.WindowState = lWindowState
            Else
                Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
            End If

            oIni.Dispose()


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorMsg)
            ' The When filter runs before unwinding, so only exceptions for which
            ' FilterNativeException returns True are caught and logged here, with its message text
            ' appended; all others propagate.
            Call LogError(ex, Err.Number, Err.Description, _
                          ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorMsg, True)
        End Try
    End Sub

    Private Sub frmReport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim sErrorMsg As String = String.Empty

        Dim oIni As OSUtility.CIni
        Dim sFormKey As String

        Try
            oIni = New OSUtility.CIni(msINI_PATH, INI_TABLE)

            sFormKey = Me.Name & "_" & TranslateReportType(mnReportType)

            ' A minimized state is never saved, so the last non-minimized state and position stay
            ' in the file and the form never reopens minimized.
            If Me.WindowState <> System.Windows.Forms.FormWindowState.Minimized Then
                ' Stored as the enum's integer, e.g. Normal = 0 and Maximized = 2, which Load
                ' compares against Normal.
                Call oIni.SaveData(sFormKey, INI_ITEM_WINDOW_STATE, CInt(Me.WindowState))
                Call oIni.SaveFormPosition(Me, sFormKey)
            End If

            oIni.Dispose()


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorMsg)
            Call LogError(ex, Err.Number, Err.Description, _
                          ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorMsg, True)
        End Try


    End Sub

    ''' <summary>
    ''' Has no Handles clause; it is attached only by AddHandler in Initialize, and only when there
    ''' are sort fields.
    ''' </summary>
    Private Sub lstSortFields_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sErrorMsg As String = String.Empty

        Try
            Call DoSort()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorMsg)
            Call LogError(ex, Err.Number, Err.Description, _
                          ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorMsg, True)
        End Try
    End Sub

    Private Sub lstDirection_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sErrorMsg As String = String.Empty

        Try
            DoSort()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorMsg)
            Call LogError(ex, Err.Number, Err.Description, _
                          ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorMsg, True)
        End Try
    End Sub

    Public Sub Initialize(ByVal nReportType As enuReportTypes, ByVal oReport As ReportDocument, ByVal sReportTitle As String, ByVal colSortFields As SortedList)
        Dim sErrorMsg As String = String.Empty

        Dim sField As String
        Dim i As Object

        Try
            Me.Text = TL("Viewing ") & sReportTitle

            mcolSortFields = colSortFields


            ' With no sort fields (Nothing or empty), the viewer fills the form, the lists stay
            ' empty, no handlers are attached, and DoSort can never run.
            If mcolSortFields IsNot Nothing Then
                If mcolSortFields.Count > 0 Then

                    For Each i In mcolSortFields.Values
                        sField = CStr(i)
                        lstSortFields.Items.Add(sField)
                    Next

                    ' The first items are selected before the handlers are attached, so these
                    ' assignments do not call DoSort before ReportSource is set below.
                    lstSortFields.SelectedIndex = 0
                    lstDirection.SelectedIndex = 0

                    AddHandler lstSortFields.SelectedIndexChanged, AddressOf lstSortFields_SelectedIndexChanged
                    AddHandler lstDirection.SelectedIndexChanged, AddressOf lstDirection_SelectedIndexChanged
                Else
                    crvReport.Dock = DockStyle.Fill
                End If
            Else
                crvReport.Dock = DockStyle.Fill
            End If

            mnReportType = nReportType
            crvReport.ReportSource = oReport

            '6-8-09 - disable drilldown for these reports
            If ((mnReportType <> enuReportTypes.enuStrategyPerformanceSummary) AndAlso (mnReportType <> enuReportTypes.enuStrategyPortfolioSimulation)) Then
                crvReport.EnableDrillDown = True
            Else
                crvReport.EnableDrillDown = False
            End If


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorMsg)
            Call LogError(ex, Err.Number, Err.Description, _
                          ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorMsg, False)
        End Try

    End Sub

    ''' <summary>
    ''' Maps a report type to the text used in the INI section key; e.g. enuTradeReport gives
    ''' "Equity Trade Report", so the key is "frmReport_Equity Trade Report". Types not listed all
    ''' return "UnknownReport" and so share one saved layout.
    ''' </summary>
    Private Shared Function TranslateReportType(ByVal nReportType As enuReportTypes) As String
        Dim sRet As String

        Select Case nReportType
            Case enuReportTypes.enuStrategyPerformanceDetail
                sRet = "StrategyPerformanceDetail"
            Case enuReportTypes.enuStrategyPerformanceSummary
                sRet = "StrategyPerformanceSummary"
            Case enuReportTypes.enuStrategyPortfolioSimulation
                sRet = "StrategyPortfolioSimulation"
            Case enuReportTypes.enuSymbolPerformanceDetail
                sRet = "SymbolPerformanceDetail"
            Case enuReportTypes.enuSymbolPerformanceSummary
                sRet = "SymbolPerformanceSummary"
            Case enuReportTypes.enuSymbolPortfolioSimulation
                sRet = "SymbolPortfolioSimulation"
            Case enuReportTypes.enuSystemsPerformance
                sRet = "SystemsPerformance"
            Case enuReportTypes.enuSystemsSummary
                sRet = "SystemsSummary"
            Case enuReportTypes.enuVoteLineReport
                sRet = "VoteLineReport"
            Case enuReportTypes.enuVoteLineSummary
                sRet = "VoteLineSummary"
            Case enuReportTypes.enuGARuleSummary
                sRet = "GARuleSummary"
            Case enuReportTypes.enuPortfolioAccountSummary
                sRet = "PortfolioAccountSummary"
            Case enuReportTypes.enuPortfolioOrdersPending
                sRet = "PortfolioOrdersPending"
            Case enuReportTypes.enuPortfolioOpenPositions
                sRet = "PortfolioOpenPositions"
            Case enuReportTypes.enuPortfolioClosedPositions
                sRet = "PortfolioClosedPositions"
            Case enuReportTypes.enuPortfolioClosedPositions
                sRet = "PortfolioClosedPositions"
            Case enuReportTypes.enuPortfolioScheduleD
                sRet = "PortfolioScheduleD"
            Case enuReportTypes.enuTradeReport
                sRet = "Equity Trade Report"
            Case enuReportTypes.enuTradesStatsReport
                sRet = "Equity Trades Statistics Report"
            Case enuReportTypes.enuConsensusReport
                sRet = "Consensus Report"
            Case enuReportTypes.enuPatternReport
                sRet = "Pattern Report"
            Case Else
                'Sentinel
                sRet = "UnknownReport"
        End Select

        Return sRet
    End Function

    ''' <summary>
    ''' Applies the selected field and direction to the report and redisplays it; it is called only
    ''' from the two list handlers.
    ''' </summary>
    Private Sub DoSort()
        Dim sField As String
        Dim nSortOption As Integer
        Dim oReport As ReportDocument
        Dim oParameterFields As ParameterFields
        Dim oParameterField As ParameterField

        ' SelectedIndex is -1 when nothing is selected, and then nothing changes.
        If lstSortFields.SelectedIndex >= 0 Then
            sField = CStr(mcolSortFields.GetKey(lstSortFields.SelectedIndex))

            nSortOption = lstDirection.SelectedIndex

            oReport = crvReport.ReportSource

            ' For the trade report, the EntryDate choice sorts by the TradeID column instead.
            If (mnReportType = enuReportTypes.enuTradeReport) AndAlso (sField = "EntryDate") Then 'sort by TradeID
                sField = "TradeID"
            End If

            ' Replaces only the first sort field. The report must define at least one sort field,
            ' and its first table must have a column named sField.
            oReport.DataDefinition.SortFields(0).Field = oReport.Database.Tables(0).Fields(sField)

            ' E.g. lstDirection index 1 does not equal SORT_ASCENDING (0), so the report sorts
            ' descending.
            If nSortOption = SORT_ASCENDING Then
                oReport.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
            Else
                oReport.DataDefinition.SortFields(0).SortDirection = SortDirection.DescendingOrder
            End If

            ' The parameter collection is read before Refresh, and each parameter's current values
            ' are set back on the report after it.
            oParameterFields = oReport.ParameterFields

            oReport.Refresh()
            For Each oParameterField In oParameterFields
                oReport.SetParameterValue(oParameterField.Name, oParameterField.CurrentValues)

            Next

            ' Assigns the re-sorted report back to the viewer so it redisplays.
            crvReport.ReportSource = oReport
        End If
    End Sub

    ''' <summary>
    ''' Passes the caption and the viewer tooltip through TL for translation.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL(Me.Text)

        'ToolTips
        Me.ToolTip1.SetToolTip(crvReport, TL("Report document."))
    End Sub
End Class
