' Sets up a short-term trend-line reversal system for the host and turns its one parameter into
' signals and, on request, a chart. CreateSignals and CreatePlot both lead into RunSignals, which
' skips a fixed 16-record warmup and hands the rest to the inherited GenerateTrendLineSignals with
' a short term and bUseHLB set to False. CreateSignals works over the caller's range without
' drawing, while CreatePlot covers every record and draws. Every override wraps its work in a Try
' whose filter asks FilterNativeException whether to log, so exceptions it rejects propagate to
' the host.
Option Explicit On

Imports System.Runtime.InteropServices

Public Class CSystemTLNRS
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..2) and mafParamValue(0..0).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Trend Line Reversal Short Term", "TLNRS", "Reversals at short-term trend lines")
        InitializeDisplaySettings(3, New String() {"Lower Band", "Trend Line", "Upper Band"})
        ' The default of 2 is the value RunSignals reads into fTLinePeriod until the host supplies
        ' another.
        InitializeParameters(1, New String() {"Band %"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat}, _
            New Single() {2})
    End Sub

#Region "Properties"
    Public Overrides ReadOnly Property AdvisorText() As String
        Get

            Dim sNativeInfo As String = String.Empty

            Try
                AdvisorText = "a Trend Line Reversal"
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' The exception is logged and not rethrown, so after a caught failure the getter
                ' returns Nothing.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get
    End Property
#End Region

#Region "Defaults"
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Dim sNativeInfo As String = String.Empty

        Try
            ' Ignores afMaxParm and reports 16, the same offset RunSignals adds to lStartRec, so
            ' change both together or the reported warmup and the first processed record will
            ' differ.
            WarmupPeriod = 16
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function
#End Region

#Region "CreateSignals"
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)

        Dim sNativeInfo As String = String.Empty

        Try
            ' Passing Nothing with bPlot False produces signals only, over the caller's own range.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub
    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)

        Dim sNativeInfo As String = String.Empty

        Try
            ' Covers records 0 to NumRec - 1; with NumRec 0 the end is -1 and RunSignals does
            ' nothing.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub
#End Region

#Region "Run Script"
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        ' Holds the only parameter, registered in the constructor as Band %, and is passed on
        ' unchanged.
        Dim fTLinePeriod As Single = mafParamValue(0)
        ' bUseHLB and enuTerm are fixed here rather than exposed as parameters, so the host cannot
        ' change them.
        Dim bUseHLB As Boolean = False
        Dim enuTerm As EldeLin.enuTerm = EldeLin.enuTerm.enuTermShort

        ' Needs at least 17 records: with lStartRec 0 and lEndRec 15, 0 + 16 > 15 and nothing
        ' runs; with lEndRec 16 GenerateTrendLineSignals gets the range 16..16.
        If lStartRec + 16 <= lEndRec Then
            ' CType throws InvalidCastException unless oDP is a COTDPBase, and the three line
            ' arrays pass through unchanged.
            GenerateTrendLineSignals(lStartRec + 16, lEndRec, CType(oDP, EldeLin.COTDPBase), bUseHLB, fTLinePeriod, enuTerm, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)
        End If

    End Sub
#End Region

End Class
