' Finds Engulfing Lines signals directly from the open and close arrays by comparing each record
' with the one before it. A long signal needs a down candle followed by an up candle whose body
' reaches strictly past both ends of the previous body; a short needs the reverse. CreateSignals
' scans the caller's range and CreatePlot scans every record. Neither draws, because the
' constructor declares no display lines. RunSignals holds all of the pattern logic; the public
' members only add exception filtering and logging.
Option Explicit On
Option Strict On

Imports EldeLin

''' <summary>
''' Engulfing Lines
''' </summary>
''' <remarks></remarks>
Public Class CSystemCNEL
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system for the host; the pattern has no lines and no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Engulfing Lines", "CNEL", "Engulfing lines candle pattern")
        InitializeDisplaySettings(0)
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Dim sRet As String

            Dim sTrace As String = String.Empty

            Try

                sRet = "an Engulfing Lines Candle Pattern"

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

            ' The scan below also looks back exactly one record, at i - 1.
            nRet = 1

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

            RunSignals(lStartRec, lEndRec, oDP, oSignals)

        Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sTrace As String = String.Empty

        Try

            ' A zero-record series gives lEndRec -1 and the range check skips the scan. A
            ' one-record series gives For i = 1 To 0, which adds nothing.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals)

        Catch exc As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)

            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)

        End Try
    End Sub

    Private Shared Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase)
        If (lEndRec >= lStartRec) Then
            Dim i As Integer

            Dim arrC() As Single = oDP.ArrClose
            Dim arrO() As Single = oDP.ArrOpen

            ' Starting at lStartRec + 1 keeps i - 1 inside the requested range. A candle whose
            ' close equals its open matches neither branch.
            For i = lStartRec + 1 To lEndRec
                'Engulfing Lines
                If (arrC(i) > arrO(i)) Then 'Up Day
                    ' Example: previous open 10 and close 9, current open 8.5 and close 10.5. The
                    ' checks 10 > 9, 10 < 10.5 and 9 > 8.5 all hold, so a long is added. A body
                    ' that only touches the earlier body fails these strict comparisons.
                    If (((arrO(i - 1) > arrC(i - 1)) AndAlso (arrO(i - 1) < arrC(i))) AndAlso (arrC(i - 1) > arrO(i))) Then
                        'Prev Down Day and the prev Open < Curr Close and Prev Close > Curr Open
                        Call oSignals.AddSignal(enuSignals.enuSignalsLong, i)
                    End If

                ElseIf (arrC(i) < arrO(i)) Then 'Down Day
                    ' Mirror example: previous open 9 and close 10, current open 10.5 and close
                    ' 8.5. The checks 9 < 10, 9 > 8.5 and 10 < 10.5 all hold, giving a short
                    ' signal at i.
                    If (((arrO(i - 1) < arrC(i - 1)) AndAlso (arrO(i - 1) > arrC(i))) AndAlso (arrC(i - 1) < arrO(i))) Then
                        'Prev Up Day and the prev Open > Curr Close and Prev Close < Curr Open
                        Call oSignals.AddSignal(enuSignals.enuSignalsShort, i)
                    End If
                End If
            Next i

        End If

    End Sub

End Class
