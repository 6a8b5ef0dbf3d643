' Builds and shows the GA rule summary report for one strategy block. Initialize stores the block
' name, rule number and result DataSet, and it must run before GenerateReport. GenerateReport
' binds the DataSet, sets the title and rule number parameters, and hands the report to
' CCrystalUtils.ShowReport.
Imports EldeLin.modOTError
Imports EldeLin.modSharedUtils
Imports EldeLin.modLocalize

Public Class CGARulesReport

    Private msBlockName As String
    Private mnRuleNumber As Long
    Private mdsGARuleResults As DataSet


    Public Sub New()

    End Sub

    Public Sub Initialize(ByVal sStrategyBlockName As String, ByVal nRuleNumber As Long, ByVal dsGARuleResults As DataSet)

        Dim sNativeStackInfo As String
        sNativeStackInfo = String.Empty

        Try

            msBlockName = sStrategyBlockName
            mnRuleNumber = nRuleNumber
            mdsGARuleResults = dsGARuleResults

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            Const br As String = vbCrLf

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & br & br & _
                     "NATIVE EXCEPTION INFO/STACK:" & br & sNativeStackInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' The report opens in a modal window with no sort fields, or goes straight to the printer when
    ''' bPrint is True; in both cases ShowReport disposes its form before returning.
    ''' </summary>
    Public Sub GenerateReport(ByVal bPrint As Boolean)


        Dim oCRReport As CReportGARuleSummary
        Dim sReportTitle As String

        Dim sNativeStackInfo As String
        sNativeStackInfo = String.Empty

        Try

            oCRReport = New CReportGARuleSummary
            sReportTitle = TL("GA Rule Summary for the '%1' block", msBlockName)

            ' Tables are bound before parameters are set; a DataSet table whose name matches no
            ' report table is simply not used.
            CCrystalUtils.SetDataSources(oCRReport, mdsGARuleResults)

            oCRReport.SetParameterValue("REPORT_TITLE", sReportTitle)
            oCRReport.SetParameterValue("RULE_NUMBER", mnRuleNumber)

            CCrystalUtils.ShowReport(oCRReport, EldeLin.enuReportTypes.enuGARuleSummary, sReportTitle, Nothing, bPrint, True)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStackInfo)
            Const br As String = vbCrLf

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & br & br & _
                     "NATIVE EXCEPTION INFO/STACK:" & br & sNativeStackInfo, False)

        End Try

    End Sub

End Class
