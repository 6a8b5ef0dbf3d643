' Emits trend line break signals over a long lookback. All analysis and drawing are left to
' GenerateTrendLineSignals, called with the medium term setting and the user band value.
' CreateSignals and CreatePlot both call RunSignals, which starts 64 bars into the range, the same
' count WarmupPeriod reports. The indicator library is never used, and the data provider is cast
' to COTDPBase before the call.
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports System.Math

Public Class CSystemTLNBL
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..2) and mafParamValue(0..0).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Trend Line Break Long Term", "TLNBL", "Breaks of long-term trend lines")
        InitializeDisplaySettings(3, New String() {"Lower Band", "Trend Line", "Upper Band"})
        InitializeParameters(1, New String() {"Band %"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat}, _
            New Single() {2})
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sPrevSource As String = String.Empty
            Try
                AdvisorText = "a Trend Line Break"
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sPrevSource)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPrevSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Fixed at 64 whatever afMaxParm holds, matching the offset RunSignals skips.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sPrevSource As String = String.Empty
        Try
            WarmupPeriod = 64
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sPrevSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPrevSource, False)
        End Try
    End Function

    Public Overrides Sub CreateSignals( _
            ByVal lStartRec As Integer, _
            ByVal lEndRec As Integer, _
            ByVal oDP As CNSDPBase, _
            ByVal oSignals As CSignalsBase, _
            ByVal oIndicators As CIndicatorLibBase)
        Dim sPrevSource As String = String.Empty
        Try
            ' oIndicators is not forwarded, because the trend line call takes only the data
            ' provider.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sPrevSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPrevSource, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim sPrevSource As String = String.Empty
        Try
            ' The plot path covers records 0 to NumRec - 1 and passes the plot object on.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sPrevSource)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sPrevSource, False)
        End Try
    End Sub

    Private Sub RunSignals( _
            ByVal lStartRec As Integer, _
            ByVal lEndRec As Integer, _
            ByVal oDP As CNSDPBase, _
            ByVal oSignals As CSignalsBase, _
            ByVal oPlot As CSystemPlotBase, _
            ByVal bPlot As Boolean)

        ' Band % (default 2) is passed as fUserAtrTerm, with bATRTermFromUser set to True beside
        ' it.
        Dim fUserAtrTerm As Single = mafParamValue(0)
        Dim bATRTermFromUser As Boolean = True
        Dim eTerm As enuTerm = enuTerm.enuTermMedium

        ' At least 65 bars are needed. With lStartRec 0 and lEndRec 64 only bar 64 is scanned, and
        ' with lEndRec 63 nothing runs. CType throws InvalidCastException if oDP is not a
        ' COTDPBase, and that exception meets the caller's filter.
        If lStartRec + 64 <= lEndRec Then
            GenerateTrendLineSignals( _
                    lStartRec + 64, lEndRec, CType(oDP, COTDPBase), bATRTermFromUser, fUserAtrTerm, _
                    eTerm, oSignals, oPlot, bPlot, manLineColor, manLineStyle, manLineWidth)
        End If
    End Sub

End Class
