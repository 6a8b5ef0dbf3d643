' Declares a Doji Star candle-pattern system whose signals come entirely from the shared candle
' generator, called with selector 4. CreateSignals hands it the caller's record range with no plot
' object and plotting off. CreatePlot hands it records 0 to NumRec-1, along with the plot object
' and this instance's line settings, so it can also draw. RunSignals is the single meeting point
' and skips the call when the end record comes before the start. Exceptions that
' modOTError.FilterNativeException accepts are logged with the filter's trace text appended to the
' stack and are not rethrown; any other exception reaches the caller.
Option Explicit On
Option Strict On

Imports EldeLin

''' <summary>
''' Doji Star
''' </summary>
''' <remarks></remarks>
Public Class CSystemCNDS
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system and its lines for the host, in the order the code reads manLine*(0..0); it has no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Doji Star", "CNDS", "Doji star candle pattern")
        ' A single display line named "Pattern"; RunSignals forwards the matching manLineColor,
        ' manLineStyle and manLineWidth values to the generator.
        InitializeDisplaySettings(1, New String() {"Pattern"})
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Dim sRet As String

            Dim sTrace As String = String.Empty

            Try

                sRet = "a Doji Star Candle Pattern"

            Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

                ' If an exception is caught, sRet was never set, so the property returns Nothing.
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

            End Try

            Return sRet
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim nRet As Integer

        Dim sTrace As String = String.Empty

        Try

            ' Fixed at 10 for every afMaxParm.
            nRet = 10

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

            RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)

        Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sTrace As String = String.Empty

        Try

            ' A series with no records yields an end of -1, so nothing is generated or drawn.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)

        Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        If (lEndRec >= lStartRec) Then
            ' Apart from the names and the warmup, this selector is the only difference from the
            ' Belt Hold class, which passes 5 along the same route.
            Const SIG_TYPE As Integer = 4

            WelmeLor.modSystemSignals.GenerateCandleSignals(lStartRec, lEndRec, SIG_TYPE, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrOpen, oSignals, oPlot, bPlot, Me.manLineColor, Me.manLineStyle, Me.manLineWidth)
        End If
    End Sub

End Class
