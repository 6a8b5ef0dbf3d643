' A report viewer form that lists symbols and shows a Crystal Reports document for the one the
' user picks. Window state, position and size are stored per form and report in an INI table in
' the user's application folder. They are restored on load and saved on close. One of the
' Initialize overloads must run before the form is used. It sets the report type, the report
' provider and the symbol list that the selection handler depends on.
Option Explicit On
Option Strict On

Imports CrystalDecisions.Shared
Imports EldeLin
Imports OSUtility
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Partial Friend Class frmSymbolReport

	Private INI_DB As String = "OT.otd"
	Private INI_TABLE As String = "INI"
	Private INI_ITEM_WINDOW_STATE As String = "WindowState"
	Private REPORT_NAME As String = "SymbolPerformanceReports"

	Private moPerfDetail As CPerformanceDetail
	Private moPerfSummary As CPerformanceSummary
	Private mnReportType As enuReportTypes

	''' <summary>
	''' Combines the user application folder with INI_DB, so the settings file sits in the user's
	''' own folder.
	''' </summary>
	Private msINI_PATH As String = OSUtility.modAppUtils.UserAppPath & "\" & INI_DB
	''' <summary>
	''' The symbol whose report is currently shown. It starts as Nothing, so the first selection
	''' always loads a report.
	''' </summary>
	Private msCurrentSymbol As String

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

       ''' <summary>
       ''' Saved geometry is restored only when the stored state is Normal. Any other value,
       ''' including a missing one (Maximized is passed as the fallback), opens the form maximized.
       ''' </summary>
       Private Sub frmReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
           Dim oIni As CIni
           Dim sNativeInfo As String = String.Empty

           Try

               oIni = New CIni(msINI_PATH, INI_TABLE)

               ' Uses the same key as the Closing handler so that saved and restored settings
               ' match.
               Dim sFormPosKey As String = Name & "_" & REPORT_NAME

               Dim itemWindowState As FormWindowState = CType(oIni.LoadData(sFormPosKey, INI_ITEM_WINDOW_STATE, FormWindowState.Maximized), FormWindowState)

               If itemWindowState = FormWindowState.Normal Then

                   oIni.RestoreFormPosition(Me, sFormPosKey, Location, Size)
                   oIni.Dispose()

                   Me.WindowState = CType(itemWindowState, FormWindowState)

               Else
                   Me.WindowState = FormWindowState.Maximized
               End If

               oIni.Dispose()

               goMouse.Done()

           Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
               ' The When filter runs FilterNativeException before the stack unwinds, which lets
               ' it fill sNativeInfo. If it returns False, the exception is not caught here.
               LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
           End Try

       End Sub

       Private Sub frmReport_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

           Dim oIni As CIni
           Dim sNativeInfo As String = String.Empty

           Try

               oIni = New CIni(msINI_PATH, INI_TABLE)

               Dim sFormPosKey As String = Name & "_" & REPORT_NAME

               ' A minimized form saves nothing, so the values from an earlier close stay in place
               ' and the next load never opens minimized.
               If WindowState <> FormWindowState.Minimized Then
                   oIni.SaveData(sFormPosKey, INI_ITEM_WINDOW_STATE, CInt(WindowState))
                   oIni.SaveFormPosition(Me, sFormPosKey)
               End If

               oIni.Dispose()

           Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
               LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
           End Try

       End Sub


	Private Sub lstSymbols_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSymbols.SelectedIndexChanged

           Dim sNativeInfo As String = String.Empty

           Try

               Dim sSymbol As String = CStr(lstSymbols.Items.Item(lstSymbols.SelectedIndex))
               ' The comparison ignores case, so switching from "abc" to "ABC" does not rebuild
               ' the report.
               If StrComp(sSymbol, msCurrentSymbol, CompareMethod.Text) <> 0 Then
                   goMouse.Busy()
                   Try
                       Select Case mnReportType
                           Case enuReportTypes.enuSymbolPerformanceDetail
                               crvReport.ReportSource = moPerfDetail.GetSymbolReport(sSymbol)
                           Case enuReportTypes.enuSymbolPerformanceSummary
                               crvReport.ReportSource = moPerfSummary.GetSymbolReport(sSymbol)
                       End Select
                       ' This is set only after the report source is assigned. If GetSymbolReport
                       ' throws, the old symbol remains and choosing the same symbol again
                       ' retries.
                       msCurrentSymbol = sSymbol
                   Finally
                       goMouse.Done()
                   End Try
               End If

           Catch oEx As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
               LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
           End Try

	End Sub

	''' <summary>
	''' Sets up detail mode, so selections call the detail object's GetSymbolReport.
	''' </summary>
	Public Overloads Sub Initialize(oPerfDetail As CPerformanceDetail, asSymbols() As String)
		Me.Text = TL("Symbol Performance Detail Viewer")
		moPerfDetail = oPerfDetail
		mnReportType = enuReportTypes.enuSymbolPerformanceDetail
		lstSymbols.[DataSource] = asSymbols
	End Sub

	Public Overloads Sub Initialize(oPerfSummary As CPerformanceSummary, asSymbols() As String)
		Me.Text = TL("Symbol Performance Summary Viewer")
		moPerfSummary = oPerfSummary
		mnReportType = enuReportTypes.enuSymbolPerformanceSummary
		' Summary reports are shown with drill-down turned off.
		crvReport.EnableDrillDown = False
		lstSymbols.[DataSource] = asSymbols
	End Sub


	''' <summary>
	''' This overload stores no report object. The selection handler has no case for this type, so
	''' picking a symbol only records it.
	''' </summary>
	Public Overloads Sub Initialize(asSymbols() As String)
		Me.Text = TL("Symbol Performance Summary Viewer")
		mnReportType = enuReportTypes.enuSymbolPortfolioSimulation
		crvReport.EnableDrillDown = False
		lstSymbols.[DataSource] = asSymbols
	End Sub

	''' <summary>
	''' Runs the tooltip text through TL, the same as the window titles above.
	''' </summary>
	Protected Overrides Sub TranslateForm()
		ToolTip1.SetToolTip(lstSymbols, TL("List of symbols you can view detailed performance reports on."))
		ToolTip1.SetToolTip(crvReport, TL("Report document."))
	End Sub

End Class
