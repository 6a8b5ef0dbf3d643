' Finds Counter Attack signals by scanning the price arrays itself rather than using the shared
' generator. For each record it calls modSystemSignals.CandleMeasurements and tests only the first
' two outputs. The current body length and fBuySellClose must have opposite signs, and the body
' must outweigh fBuySellClose. The close must also lie within an eighth of the body from the
' previous close. CreateSignals scans the caller's range and CreatePlot scans every record;
' neither draws, because the constructor declares no display lines.
Option Explicit On
Option Strict On

Imports EldeLin

''' <summary>
''' Counter Attack
''' </summary>
''' <remarks></remarks>
Public Class CSystemCNCA
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system for the host; the pattern has no lines and no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Counter Attack", "CNCA", "Counter attack candle pattern")
        ' Zero display lines, so no manLine settings are passed anywhere and CreatePlot only adds
        ' signals.
        InitializeDisplaySettings(0)
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Dim sRet As String

            Dim sTrace As String = String.Empty

            Try

                sRet = "a Counter Attack Candle Pattern"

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

            nRet = 9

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

            ' The plot object is not forwarded. A zero-record series gives an end of -1, which the
            ' range check in RunSignals rejects.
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
            Dim arrH() As Single = oDP.ArrHigh
            Dim arrL() As Single = oDP.ArrLow

            Dim fBodyLngthCurrent As Single

            Dim fBuySellClose As Single

            ' These receive the remaining outputs of CandleMeasurements, which the call requires
            ' even though the tests below read only the first two.
            Dim fMeasure3 As Single
            Dim fMeasure4 As Single
            Dim fMeasure5 As Single
            Dim fMeasure6 As Single
            Dim fMeasure7 As Single
            Dim fMeasure8 As Single
            Dim fMeasure9 As Single
            Dim fMeasure10 As Single
            Dim fMeasure11 As Single

            ' Starting four records past lStartRec means a range of fewer than five records runs
            ' no iterations; for example, lStartRec 0 and lEndRec 3 give For i = 4 To 3. It also
            ' keeps i - 1 at or above lStartRec + 3.
            For i = lStartRec + 4 To lEndRec
                Call modSystemSignals.CandleMeasurements(arrO, arrC, arrH, arrL, fBodyLngthCurrent, _
                                               fBuySellClose, fMeasure3, fMeasure4, fMeasure5, _
                                               fMeasure6, fMeasure7, fMeasure8, fMeasure9, _
                                               fMeasure10, fMeasure11, i)

                ' Opposite signs of fBuySellClose and fBodyLngthCurrent pick the direction. A zero
                ' in either leaves the record without a signal, since every test is strict.
                If (fBuySellClose < 0) Then
                    'Look for a Bullish Entry
                    If (fBodyLngthCurrent > 0) Then
                        ' Worked case: body 2.0, fBuySellClose -1.5 and closes 50.1 and 50.0. The
                        ' gap of 0.1 is below 2.0 / 8 = 0.25 and 2.0 is above 1.5, so a long
                        ' signal is added at i.
                        If (System.Math.Abs(arrC(i) - arrC(i - 1)) < fBodyLngthCurrent / 8) Then
                            If (fBodyLngthCurrent > System.Math.Abs(fBuySellClose)) Then
                                Call oSignals.AddSignal(enuSignals.enuSignalsLong, i)
                            End If
                        End If
                    End If

                ElseIf (fBuySellClose > 0) Then
                    'Look for a Bearish Entry
                    If (fBodyLngthCurrent < 0) Then
                        ' Mirror case: body -2.0, fBuySellClose 1.5 and closes 49.8 and 50.0. The
                        ' gap of 0.2 is below 0.25 and 2.0 is above 1.5, so a short is added;
                        ' equal values would fail these strict comparisons.
                        If (System.Math.Abs(arrC(i) - arrC(i - 1)) < System.Math.Abs(fBodyLngthCurrent) / 8) Then
                            If (System.Math.Abs(fBodyLngthCurrent) > fBuySellClose) Then
                                Call oSignals.AddSignal(enuSignals.enuSignalsShort, i)
                            End If
                        End If
                    End If
                End If

            Next i
        End If
    End Sub

End Class
