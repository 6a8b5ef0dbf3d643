' Lets the user pick a strategy or symbol report on one of two tabs and then view or print it for
' the chosen strategy and period/compression. Initialize must run first: it stores the profile
' path, strategy names and settings, fills the strategy combo and time-frame control, and loads
' the symbol list. Until then, tab changes do nothing. The View and Print buttons turn the active
' tab and list index into a report number and dispatch it to one of three report helpers. Each of
' these reads the form's shared state (profile name, strategy names, settings and current
' period/compression) when it runs.
Imports dao
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Imports EldeLin.modLocalize
Imports EldeLin.modMain
Imports EldeLin.modOTError
Imports OSUtility.modUtility
Imports OSUtility.modUtilityDB
Imports EldeLin.modGlobals
Imports OSUtility.modUtilityMain
Imports OSUtility.modDBUtils

Public Class frmReportSetup
    Inherits EldeLin.frmBase
    Private Const DB_CONN_STRING As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
    Private Const OT_PROFILE_DB_EXT As String = ".otp"

    Private Const ALL_STRATEGIES_DEF As String = "All Strategies"

    Private Const PRINTER_SETTINGS As Integer = 64
    Private Const REPORT_STRATEGY_BASE As Integer = 20
    Private Const REPORT_STRATEGY_PERFORMANCE_SUMMARY As Integer = REPORT_STRATEGY_BASE
    Private Const REPORT_STRATEGY_PERFORMANCE_DETAILED As Integer = REPORT_STRATEGY_BASE + 1
    Private Enum enuReportTabs
        enuTabStrategyReport
        enuTabSymbolReport
    End Enum

    Private Const REPORT_SYMBOL_BASE As Integer = 30
    Private Const REPORT_SYMBOL_PERFORMANCE_SUMMARY As Integer = REPORT_SYMBOL_BASE
    Private Const REPORT_SYMBOL_PERFORMANCE_DETAILED As Integer = REPORT_SYMBOL_BASE + 1
    Private Const REPORT_SYMBOL_VOTELINE_SHORT As Integer = REPORT_SYMBOL_BASE + 2
    Private Const REPORT_SYMBOL_VOTELINE_LONG As Integer = REPORT_SYMBOL_BASE + 3

    ''' <summary>
    ''' Supplies the periodicity and compression that every report helper reads when it builds its
    ''' report.
    ''' </summary>
    Dim WithEvents ctlCmbPC As New OSUtility.ctlCmbPC
    Dim mcolTimeFrames As SortedList
    Dim mbInitialized As Boolean
    ''' <summary>
    ''' Index of the tab page that currently holds pnlTimeFrame. It starts at 0, so the panel is
    ''' first taken from the strategy tab.
    ''' </summary>
    Dim mnPrevTabIndex As Integer
    Dim msProfilePath As String
    Dim msProfileName As String
    ''' <summary>
    ''' Kept from Initialize; element 0 seeds the symbol list, and the whole array goes to the
    ''' performance summary report.
    ''' </summary>
    Dim masStrategyNames() As String

    Dim mtSettings As TypeAnalyzeSettings

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ctlCmbPC.SetControlSize(lblctlCmbPC)

    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Report Selection")
        cmdPrint.Text = TL("&Print")
        cmdView.Text = TL("&View")
        cmdPrintSetup.Text = TL("Print &Setup")
        cmdClose.Text = TL("&Close")

        ToolTip1.SetToolTip(cmdView, TL("View a report for the current selection."))
        ToolTip1.SetToolTip(cmdPrint, TL("Print a report for the current selection."))
        ToolTip1.SetToolTip(cmdPrintSetup, TL("Modify printer settings."))
        ToolTip1.SetToolTip(cmdClose, TL("Cancel current report selection."))
    End Sub

    ''' <summary>
    ''' Every handler follows the same pattern: the Catch runs only when FilterNativeException
    ''' returns True for the exception. Whatever sNativeInfo then holds is appended to the logged
    ''' stack trace.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdClose.Click

        Dim sNativeInfo As String = String.Empty
        Try
            Me.Close()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub cmdPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrint.Click

        Dim sNativeInfo As String = String.Empty
        Dim nReportID As Integer
        Try
            goMouse.Busy()

            ' The report number is the tab's base plus the list index. For example, symbol tab
            ' index 2 gives 30 + 2 = 32, the short vote line report. An unmatched tab or index -1
            ' on the strategy tab (giving 19) leaves a number that matches no case below, so no
            ' report runs.
            Select Case tabReportsSelection.SelectedIndex
                Case enuReportTabs.enuTabStrategyReport
                    nReportID = REPORT_STRATEGY_BASE + lstProfileReports.SelectedIndex
                Case enuReportTabs.enuTabSymbolReport
                    nReportID = REPORT_SYMBOL_BASE + lstSymbolReports.SelectedIndex
            End Select

            ' Each case passes True so the helper prints rather than displays. The report type
            ' passed along is what varies the output within a helper.
            Select Case nReportID
                Case REPORT_STRATEGY_PERFORMANCE_SUMMARY
                    DoPerformanceSummaryReport(True, enuReportTypes.enuStrategyPerformanceSummary) 'so performance detail report is on all strategies
                Case REPORT_STRATEGY_PERFORMANCE_DETAILED
                    DoPerformanceDetailedReport(True, enuReportTypes.enuStrategyPerformanceDetail)
                Case REPORT_SYMBOL_PERFORMANCE_DETAILED
                    DoPerformanceDetailedReport(True, enuReportTypes.enuSymbolPerformanceDetail)
                Case REPORT_SYMBOL_PERFORMANCE_SUMMARY
                    DoPerformanceSummaryReport(True, enuReportTypes.enuSymbolPerformanceSummary)
                Case REPORT_SYMBOL_VOTELINE_LONG
                    DoSymbolVoteLineReport(True, enuReportTypes.enuVoteLineReport)
                Case REPORT_SYMBOL_VOTELINE_SHORT
                    DoSymbolVoteLineReport(True, enuReportTypes.enuVoteLineSummary)
            End Select

            goMouse.Done()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub cmdView_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdView.Click

        Dim sNativeInfo As String = String.Empty
        Dim nReportID As Integer
        Try
            goMouse.Busy()

            ' Same numbering as cmdPrint_Click. Only the first argument differs: False asks for an
            ' on-screen view.
            Select Case tabReportsSelection.SelectedIndex
                Case enuReportTabs.enuTabStrategyReport
                    nReportID = REPORT_STRATEGY_BASE + lstProfileReports.SelectedIndex
                Case enuReportTabs.enuTabSymbolReport
                    nReportID = REPORT_SYMBOL_BASE + lstSymbolReports.SelectedIndex
            End Select


            Select Case nReportID
                Case REPORT_STRATEGY_PERFORMANCE_SUMMARY
                    DoPerformanceSummaryReport(False, enuReportTypes.enuStrategyPerformanceSummary)
                Case REPORT_STRATEGY_PERFORMANCE_DETAILED
                    DoPerformanceDetailedReport(False, enuReportTypes.enuStrategyPerformanceDetail)
                Case REPORT_SYMBOL_PERFORMANCE_DETAILED
                    DoPerformanceDetailedReport(False, enuReportTypes.enuSymbolPerformanceDetail)
                Case REPORT_SYMBOL_PERFORMANCE_SUMMARY
                    DoPerformanceSummaryReport(False, enuReportTypes.enuSymbolPerformanceSummary)
                Case REPORT_SYMBOL_VOTELINE_LONG
                    DoSymbolVoteLineReport(False, enuReportTypes.enuVoteLineReport)
                Case REPORT_SYMBOL_VOTELINE_SHORT
                    DoSymbolVoteLineReport(False, enuReportTypes.enuVoteLineSummary)
            End Select

            goMouse.Done()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub cmdPrintSetup_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdPrintSetup.Click

        Dim sNativeInfo As String = String.Empty
        Try
            dlgPrintSetup.ShowDialog(Me)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub tabReportsSelection_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tabReportsSelection.SelectedIndexChanged

        Dim sNativeInfo As String = String.Empty
        Try
            SetupTabs()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub lstProfileReports_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstProfileReports.SelectedIndexChanged

        Dim sNativeInfo As String = String.Empty
        Try
            cmdPrint.Enabled = True
            cmdView.Enabled = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub lstSymbolReports_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstSymbolReports.SelectedIndexChanged

        Dim sNativeInfo As String = String.Empty
        Try
            cmdPrint.Enabled = True
            cmdView.Enabled = True
            ' The performance reports on this tab hide the symbol picker and disable Print,
            ' leaving only View. The vote line reports need a symbol, so the picker is shown, and
            ' Print stays enabled from the lines above.
            Select Case REPORT_SYMBOL_BASE + lstSymbolReports.SelectedIndex
                Case REPORT_SYMBOL_PERFORMANCE_DETAILED
                    lblSymbols.Visible = False
                    lstSymbols.Visible = False
                    cmdPrint.Enabled = False
                Case REPORT_SYMBOL_PERFORMANCE_SUMMARY
                    lblSymbols.Visible = False
                    lstSymbols.Visible = False
                    cmdPrint.Enabled = False
                Case REPORT_SYMBOL_VOTELINE_LONG
                    lblSymbols.Visible = True
                    lstSymbols.Visible = True
                Case REPORT_SYMBOL_VOTELINE_SHORT
                    lblSymbols.Visible = True
                    lstSymbols.Visible = True
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub


    ''' <summary>
    ''' Precondition: asStrategyNames must hold at least one name, because index 0 is selected in
    ''' the combo and used to load symbols. An empty array throws inside the Try and is logged with
    ''' False rather than True, unlike the button handlers.
    ''' </summary>
    Public Sub Initialize(ByVal sProfilePath As String, ByVal sProfileName As String, ByVal asStrategyNames() As String, ByVal colTimeFrames As SortedList, ByRef tSettings As TypeAnalyzeSettings)

        Dim sNativeInfo As String = String.Empty
        Try
            goMouse.Busy()

            masStrategyNames = asStrategyNames
            mtSettings = tSettings

            ' The time frame list must be made before the control is set up or filled.
            ctlCmbPC.ResetCollection()
            ' ShowAll is set before AddALLPCs and Init below. This follows the order the comment
            ' above requires.
            ctlCmbPC.ShowAll = True

            'add all of the strategies for this profile
            Dim i As Integer
            For i = 0 To asStrategyNames.Length - 1
                cmbStrategy.Items.Add(asStrategyNames(i))
            Next i
            cmbStrategy.SelectedIndex = 0

            msProfilePath = sProfilePath
            msProfileName = sProfileName
            mcolTimeFrames = colTimeFrames

            ctlCmbPC.AddALLPCs(colTimeFrames)
            ' Init gets an invalid periodicity and -1, so the control starts with no specific time
            ' frame given by this form.
            ctlCmbPC.Init(enuPeriodicity.enuPeriodInvalid, -1)

            'for throwing up the focus list(if turned on at a dialog in the analyze process)
            SetupSymbolsList(masStrategyNames(0))

            ' Set last, so SetupTabs ignores tab events raised while the form is still being
            ' filled.
            mbInitialized = True

            goMouse.Done()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Private Sub SetupTabs()

        If Not mbInitialized Then Exit Sub

        ' Switching tabs reselects the first report. Print is enabled for strategy reports but
        ' disabled for the symbol tab, whose first report is a performance report that
        ' lstSymbolReports_SelectedIndexChanged also leaves view-only.
        Select Case tabReportsSelection.SelectedIndex
            Case enuReportTabs.enuTabStrategyReport
                lstProfileReports.SelectedIndex = 0
                cmdPrint.Enabled = True
            Case enuReportTabs.enuTabSymbolReport
                lstSymbolReports.SelectedIndex = 0
                cmdPrint.Enabled = False
        End Select


        ' can't just move the panel since one tab uses it as param instead of period/time
        tabReportsSelection.TabPages.Item(mnPrevTabIndex).Controls.Remove(pnlTimeFrame)
        tabReportsSelection.TabPages.Item(tabReportsSelection.SelectedIndex).Controls.Add(pnlTimeFrame)

        mnPrevTabIndex = tabReportsSelection.SelectedIndex

    End Sub

    Private Sub DoPerformanceSummaryReport(ByVal bPrint As Boolean, ByVal nReportType As enuReportTypes)
        Const PROC_NAME As String = "DoPerformanceSummaryReport"
        Dim sMSG As String

        ' If opens only the database the profile uses.
        Dim DetailRep As New CPerformanceSummary(If(goProfile.FLUsesDSSView, goDBResultsDSS(), goDBResults()))
        ' Initialize returns False when there is nothing to report. The report is generated only
        ' on True; otherwise a message explains why nothing appeared.
        If DetailRep.Initialize(enuScanList.enuScanListFocusList, msProfileName, masStrategyNames, cmbStrategy.Text, ctlCmbPC.Periodicity, ctlCmbPC.Compression, mtSettings) Then
            DetailRep.GenerateReport(bPrint, nReportType)
        Else
            ' The strategy summary covers all enabled strategies, so its message says so. The
            ' symbol summary message refers to the selected strategy.
            If nReportType = enuReportTypes.enuStrategyPerformanceSummary Then
                'for all strategies 
                sMSG = TL("There are no orders for all enabled strategies, please run the To Do List.")
            Else
                sMSG = TL("There are no orders for current selected strategy, please run the To Do List.")
            End If
            MsgBox(sMSG, MsgBoxStyle.Information, TL("No Orders Found!"))
        End If
    End Sub

    Private Sub DoPerformanceDetailedReport(ByVal bPrint As Boolean, ByVal nReportType As enuReportTypes)
        'performance detail if not 'ALL'

        Const PROC_NAME As String = "DoPerformanceDetailedReport"
        Dim sMsg As String

        ' Same database choice as the summary report. Unlike the summary, this path passes only
        ' the selected strategy and disposes the report object after either outcome.
        Dim DetailRep As New CPerformanceDetail(If(goProfile.FLUsesDSSView, goDBResultsDSS(), goDBResults()))
        If DetailRep.Initialize(msProfileName, cmbStrategy.Text, ctlCmbPC.Periodicity, ctlCmbPC.Compression, mtSettings) Then
            DetailRep.GenerateReport(bPrint, nReportType)
        Else
            sMsg = TL("There are no orders for current selected strategy, please run the To Do List.")
            MsgBox(sMsg, MsgBoxStyle.Information, TL("No Orders Found!"))
        End If
        DetailRep.Dispose()
    End Sub

    Private Sub DoSymbolVoteLineReport(ByVal bPrint As Boolean, ByVal nReportType As enuReportTypes)

        Dim VoteLineRep As New CVoteline

        Dim sSymbl As String
        Dim nPeriod As enuPeriodicity
        Dim nCompression As Short


        ' A negative index means either the list is empty or nothing is selected. The two cases
        ' get different messages, and no report is generated for either.
        If lstSymbols.SelectedIndex < 0 Then
            'either there are no symbols to choose from or this report isn't wanted for all the symbols

            Dim sMsg As String
            Dim sTitle As String

            If lstSymbols.Items.Count = 0 Then
                sMsg = TL("There are no orders for current selected strategy, please run the To Do List.")
                sTitle = TL("No Orders Found!")
            Else
                sMsg = TL("Please select a symbol to run the report on.")
                sTitle = TL("No symbol selected.")
            End If

            MsgBox(sMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, sTitle)
            Exit Sub
        Else
            'the one chosen
            sSymbl = CStr(lstSymbols.Items.Item(lstSymbols.SelectedIndex))
        End If

        nPeriod = ctlCmbPC.Periodicity
        nCompression = ctlCmbPC.Compression

        ' The engine is given the symbol, report type and time frame before
        ' VoteLineRep.GenerateReport runs with the same report type. The report takes no symbol or
        ' period itself.
        goReportingEngineLib.GenerateVoteLineReportDB(sSymbl, nReportType, nPeriod, nCompression)

        VoteLineRep.GenerateReport(nReportType, bPrint)

    End Sub

    Private Sub SetupSymbolsList(ByVal sStrategyName As String)
        'sets up a focus list based on a particular strategy

        Dim oCADO As New CADOConnection
        Dim rsRecords As System.Data.Common.DbDataReader
        Dim sSQL As String
        Dim sFocusListTable As String

        ' For a name that SQLFixup leaves unchanged, such as Trend, the query reads
        ' [FocusList_Trend] and returns each symbol once in ascending order.
        sFocusListTable = "FocusList_" & SQLFixup(sStrategyName)
        sSQL = "Select Distinct [Symbol] From [" & sFocusListTable & "] Order By [Symbol] Asc;"


        ' The connection string is the Jet OLE DB provider prefix followed directly by the profile
        ' file path.
        oCADO.Open(DB_CONN_STRING & msProfilePath)

        ' A strategy without a focus list table adds no symbols, so the list is disabled below.
        ' DoSymbolVoteLineReport then reports that no orders were found.
        If oCADO.TableExists(sFocusListTable) Then
            rsRecords = oCADO.GetDataReader(sSQL)
            While rsRecords.Read
                lstSymbols.Items.Add((rsRecords("Symbol")))
            End While
        End If

        oCADO.Close()

        lstSymbols.Enabled = lstSymbols.Items.Count > 0
        ' The first symbol is preselected only when the list has entries, since SelectedIndex 0 on
        ' an empty list would be out of range.
        If lstSymbols.Enabled Then lstSymbols.SelectedIndex = 0

    End Sub
End Class
