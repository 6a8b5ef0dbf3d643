' Registers a candle-pattern system with the host and gets its signals from the shared candle
' generator, called with selector 5. CreateSignals passes the caller's record range with no plot
' object, so the generator only records signals. CreatePlot passes records 0 to NumRec-1, along
' with the plot object and this instance's line color, style and width, so the generator can also
' draw. Both paths meet in RunSignals, which does nothing when the range is empty or reversed. In
' each overridable member, a Try filter, modOTError.FilterNativeException, decides which
' exceptions are logged and swallowed; all others reach the caller.
Option Explicit On
Option Strict On

Imports EldeLin

''' <summary>
''' Belt Hold
''' </summary>
''' <remarks></remarks>
Public Class CSystemCNBH
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system and its lines for the host, in the order the code reads manLine*(0..0); it has no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Belt Hold", "CNBH", "Belt hold candle pattern")
        InitializeDisplaySettings(1, New String() {"Pattern"})
        ' The parameter count is zero and the name, type and default arrays are empty, so no
        ' tunable value exists for this system.
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Dim sRet As String

            Dim sTrace As String = String.Empty

            Try

                ' If the filter catches an exception here, sRet is never assigned and the getter
                ' returns Nothing.
                sRet = "a Belt Hold Candle Pattern"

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

            ' A fixed count, returned for any afMaxParm; this override neither reads nor changes
            ' the array.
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

            ' Nothing and False ask the generator for signals only, over the caller's range.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)

        Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sTrace As String = String.Empty

        Try

            ' The full series is scanned. With NumRec = 0 the end record becomes -1, RunSignals
            ' sees -1 < 0 and returns without calling the generator.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)

        Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        If (lEndRec >= lStartRec) Then
            ' The selector is what sets this class apart from its siblings that call the same
            ' generator, which pass 4 and 1.
            Const SIG_TYPE As Integer = 5

            WelmeLor.modSystemSignals.GenerateCandleSignals(lStartRec, lEndRec, SIG_TYPE, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrOpen, oSignals, oPlot, bPlot, Me.manLineColor, Me.manLineStyle, Me.manLineWidth)
        End If
    End Sub

End Class
