' Declares a Hammer and Hanging Man candle-pattern system that computes nothing itself: RunSignals
' forwards the high, low, close and open arrays to the shared candle generator with selector 1.
' CreateSignals uses the caller's range with plotting off and no plot object. CreatePlot uses
' records 0 to NumRec-1 and supplies the plot object plus this instance's line color, style and
' width for drawing. Public members log exceptions that modOTError.FilterNativeException accepts
' and let all others propagate.
Option Explicit On
Option Strict On

Imports EldeLin

''' <summary>
''' One class registers both names in its description and passes a single selector to the generator.
''' </summary>
Public Class CSystemCNHMR
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system and its lines for the host, in the order the code reads manLine*(0..0); it has no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Hammer/Hanging Man", "CNHMR", "Hammer and hanging man candle patterns")
        InitializeDisplaySettings(1, New String() {"Pattern"})
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Dim sRet As String

            Dim sTrace As String = String.Empty

            Try

                ' A caught exception leaves sRet unset, so Nothing is returned.
                sRet = "a Hammer/Hanging Man Candle Pattern"

            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

            End Try

            Return sRet
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim nRet As Integer

        Dim sTrace As String = String.Empty

        Try

            ' The same fixed warmup as the Belt Hold class; afMaxParm does not change it.
            nRet = 8

        Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try

        Return nRet
    End Function

    ''' <summary>
    ''' Create the signals for this system
    ''' </summary>
    ''' <param name="lStartRec"></param>
    ''' <param name="lEndRec"></param>
    ''' <param name="oDP"></param>
    ''' <param name="oSignals"></param>
    ''' <param name="oIndicators"></param>
    ''' <remarks></remarks>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sTrace As String = String.Empty

        Try

            ' Nothing and False keep the generator from drawing while it records signals for the
            ' caller's range.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)

        Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sTrace As String = String.Empty

        Try

            ' With zero records the end index is -1, and the range check in RunSignals skips the
            ' generator.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)

        Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        If (lEndRec >= lStartRec) Then
            ' The sibling classes that call the same generator pass 5 and 4, so changing this
            ' value changes what the generator is asked to detect.
            Const SIG_TYPE As Integer = 1

            WelmeLor.modSystemSignals.GenerateCandleSignals(lStartRec, lEndRec, SIG_TYPE, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrOpen, oSignals, oPlot, bPlot, Me.manLineColor, Me.manLineStyle, Me.manLineWidth)
        End If
    End Sub


End Class
