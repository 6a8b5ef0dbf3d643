' Finds Harami signals by combining CandleMeasurements output with direct open and close
' comparisons at each record. A signal needs a current body whose size is under an eighth of
' fBuySellClose's size, and the sign of fBuySellClose chooses long or short. The previous open and
' close are then compared with the current open and close; which current price each one is paired
' with depends on the sign of fBodyLngthCurrent. CreateSignals scans the caller's range and
' CreatePlot scans all records. Nothing is drawn, because no display lines are declared.
Option Explicit On
Option Strict On

Imports EldeLin

''' <summary>
''' Harami
''' </summary>
''' <remarks></remarks>
Public Class CSystemCNHAM
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system for the host; the pattern has no lines and no parameters.
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassPattern)
        InitializeDescription("Harami", "CNHAM", "Harami candle pattern")
        ' No display lines are declared, so the plot object given to CreatePlot is never passed
        ' on.
        InitializeDisplaySettings(0)
        InitializeParameters(0, New String() {}, New enuParamType() {}, New Single() {})
    End Sub

    Public Overrides ReadOnly Property AdvisorText As String
        Get
            Dim sRet As String

            Dim sTrace As String = String.Empty

            Try

                sRet = "a Harami Candle Pattern"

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

            nRet = 4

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

            ' With zero records the end index is -1 and RunSignals skips the scan.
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

            ' These take the other outputs of CandleMeasurements, which the call requires; the
            ' Harami tests read only fBodyLngthCurrent and fBuySellClose.
            Dim fMeasure3 As Single
            Dim fMeasure4 As Single
            Dim fMeasure5 As Single
            Dim fMeasure6 As Single
            Dim fMeasure7 As Single
            Dim fMeasure8 As Single
            Dim fMeasure9 As Single
            Dim fMeasure10 As Single
            Dim fMeasure11 As Single

            ' Starting four records past lStartRec means ranges shorter than five records produce
            ' no signals, and i - 1 never falls below lStartRec + 3.
            For i = lStartRec + 4 To lEndRec
                ' The conditions below use IIf, which evaluates both candidate prices and returns
                ' Object; that is why the CSng conversions are needed under Option Strict. Each
                ' AndAlso chain stops at its first false test.
                Call modSystemSignals.CandleMeasurements(arrO, arrC, arrH, arrL, fBodyLngthCurrent, _
                                               fBuySellClose, fMeasure3, fMeasure4, fMeasure5, _
                                               fMeasure6, fMeasure7, fMeasure8, fMeasure9, _
                                               fMeasure10, fMeasure11, i)

                'Look for a Bullish Long
                If ((fBuySellClose < 0) _
                        AndAlso (System.Math.Abs(fBodyLngthCurrent) < System.Math.Abs(fBuySellClose) / 8) _
                        AndAlso _
                                                    (arrO(i - 1) > CSng(IIf(fBodyLngthCurrent > 0, _
                                                                                       arrC(i), _
                                                                                        arrO(i)))) _
                        AndAlso _
                                                    (arrC(i - 1) < CSng(IIf(fBodyLngthCurrent > 0, _
                                                                                       arrO(i), _
                                                                                       arrC(i)))) _
                        ) Then

                    ' Worked long case: fBuySellClose -4 and body 0.3 give 0.3 < 4 / 8 = 0.5. With
                    ' the body above zero, previous open 22 is compared with current close 20.2
                    ' and previous close 18 with current open 19.9. Both 22 > 20.2 and 18 < 19.9
                    ' hold.
                    Call oSignals.AddSignal(enuSignals.enuSignalsLong, i)

                    'Look for a short
                ElseIf _
                    ((fBuySellClose > 0) _
                        AndAlso (System.Math.Abs(fBodyLngthCurrent) < System.Math.Abs(fBuySellClose) / 8) _
                        AndAlso _
                                                    (arrO(i - 1) < CSng(IIf(fBodyLngthCurrent < 0, _
                                                                                       arrC(i), _
                                                                                        arrO(i)))) _
                        AndAlso _
                                                    (arrC(i - 1) > CSng(IIf(fBodyLngthCurrent < 0, _
                                                                                       arrO(i), _
                                                                                       arrC(i)))) _
                        ) Then

                    ' Worked short case: fBuySellClose 4 and body -0.3 pass the 0.5 size test.
                    ' With the body below zero, previous open 18 is compared with current close
                    ' 19.9 and previous close 22 with current open 20.2, and both tests hold. The
                    ' long branch requires fBuySellClose below zero, so one record cannot trigger
                    ' both.
                    Call oSignals.AddSignal(enuSignals.enuSignalsShort, i)

                End If

            Next i
        End If

    End Sub

End Class
