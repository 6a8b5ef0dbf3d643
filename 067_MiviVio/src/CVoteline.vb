' Shows or prints the two vote line reports, both drawn from a local database file in the user's
' application folder. GenerateReport picks the report by type and hands off to a private builder.
' The builder creates the report, points its connection at that file and shows it.
Imports OSDataStoreAPI
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' The two GUIDs fix the class and interface identities that COM clients bind to, so changing them
''' breaks existing callers.
''' </summary>
<ComClass("768A3C70-764E-40BE-BDCB-FA45EF997507", "3E35DC00-B092-43B1-AD85-6818464E924D")> _
Public Class CVoteline

    Private Const TITLE_VOTELINE_REPORT As String = "Voteline Report"
    Private Const TITLE_VOTELINE_SUMMARY As String = "Voteline Summary Report"
    Private Const REPORT_SYMBOL_VOTELINE_DB As String = "voterept.mdb"

    Private msDBPath As String

    ''' <summary>
    ''' The host builds the vote line database beside the user's other report files.
    ''' </summary>
    Public Sub New()
        msDBPath = OSUtility.modAppUtils.UserAppPath & "\" & REPORT_SYMBOL_VOTELINE_DB
    End Sub

    Public Function GenerateReport(ByVal nReportType As enuReportTypes, ByVal bPrint As Boolean) As Boolean

        Dim sNativeInfo As String = String.Empty

        Try
            Select Case nReportType
                Case enuReportTypes.enuVoteLineSummary
                    Return GenerateVotelineSummary(bPrint)
                Case enuReportTypes.enuVoteLineReport
                    Return GenerateVotelineReport(bPrint)
                ' Any other report type does nothing and returns False.
                Case Else
                    Return False
            End Select
        Catch ExceptionErr As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ExceptionErr, Err.Number, Err.Description, ExceptionErr.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Private Function GenerateVotelineReport(ByVal bPrint As Boolean) As Boolean

        Dim oReport As CReportVoteline

        oReport = New CReportVoteline

        ' Apply connection info to LOCAL dB
        Call CCrystalUtils.ApplyConnectionInfo(oReport, "Admin", "", msDBPath)

        ' Exceptions here are not caught locally and reach GenerateReport's filter; when nothing
        ' throws, the result is always True.
        Call CCrystalUtils.ShowReport(oReport, enuReportTypes.enuVoteLineReport, TITLE_VOTELINE_REPORT, Nothing, bPrint, True)

        Return True

    End Function

    Private Function GenerateVotelineSummary(ByVal bPrint As Boolean) As Boolean

        Dim oReport As CReportVoteline

        oReport = New CReportVoteline

        ' Apply connection info to LOCAL dB
        Call CCrystalUtils.ApplyConnectionInfo(oReport, "Admin", "", msDBPath)

        ' Uses the same report class as the detailed report; only the report type and title passed
        ' to ShowReport differ.
        Call CCrystalUtils.ShowReport(oReport, enuReportTypes.enuVoteLineSummary, TITLE_VOTELINE_SUMMARY, Nothing, bPrint, True)

        Return True

    End Function

End Class
