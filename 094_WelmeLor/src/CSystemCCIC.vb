Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Trading system that signals on CCI band crossings. It buys when the index crosses up through
''' -100 and sells when it crosses down through +100. Each side is armed by the opposite crossing of
''' the same band.
''' </summary>
Public Class CSystemCCIC
    Inherits CSystemBase        ' IMPORTANT: You need this, or create your own implementation if inheriting from CSystemXBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..0).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("CCI Crossover", "CCIC", "Buys when the CCI crosses up through -100 and sells when it crosses down through +100")
        InitializeDisplaySettings(1, New String() {"CCI"})
        InitializeParameters(1, New String() {"Periods"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger}, _
            New Single() {14})
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try

                AdvisorText = "a CCI Crossover"
                ' Later you can use AdvisorText for the Text part of a natural-text message
                ' for example CIP(20, 100) returns "TRUE when ...a + AdvisorText"

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' When the exception filter accepts the error, it is logged and not rethrown, so
                ' the property returns Nothing.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property


    ''' <summary>
    ''' Warm-up is twice the lookback plus one, e.g. 14 gives 29. Math.Round rounds halves to even,
    ''' so 14.5 also gives 29. After a logged error the result is 0.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Dim sNativeInfo As String = String.Empty

        Try

            ' WarmupPeriod returns the minimal number of input records needed to create successfull signals
            ' In most system this will be the longest (optimized lookback) used by any indicator function
            ' used inside the translated Stratasy function...
            ' In other cases you may have a CCI(..) call or an avrMax(Value,10) and the warmupperiod is then 
            ' 10 or the CCI() look-back (whichever is largest).  
            ' Some 'system' signals - like stops - may have variable warmups...

            ' Translated function: CCIC(lPoint, fLevelU, fLevelD)
            WarmupPeriod = CInt(System.Math.Round(CDbl(afMaxParm(0))) * 2 + 1)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Signal-only path. Passing Nothing for oPlot is allowed because RunSignals touches oPlot only
    ''' when bPlot is True.
    ''' </summary>
    Public Overrides Sub CreateSignals( _
                ByVal lStartRec As Integer, _
                ByVal lEndRec As Integer, _
                ByVal oDP As CNSDPBase, _
                ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase)

        Dim sNativeInfo As String = String.Empty

        Try

            ' This procedure generates buy/sell signals only
            ' The Signals object is used to store the (intermediate/final) results
            ' The Data object is passed for all data-relared info (price/volume, dates)
            ' The IndicatorLib Object is used to access to approved standard indicators and signals

            ' Do the signals & plot...
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Runs over the whole series, records 0 to NumRec - 1. An empty series gives lEndRec = -1, and
    ''' RunSignals returns at once.
    ''' </summary>
    Public Overrides Sub CreatePlot( _
                ByVal oDP As CNSDPBase, _
                ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase, _
                ByVal oPlot As CSystemPlotBase)

        Dim sNativeInfo As String = String.Empty

        Try

            ' This procedure generates buy/sell signals only
            ' The Signals object is used to store the (intermediate/final) results
            ' The Data object is passed for all data-relared info (price/volume, dates)
            ' The IndicatorLib Object is used to access to approved standard indicators and signals
            ' The CHD_PlotLib oPlot object is used to access the plotting functions
            ' oPlot can also be Nothing if ONLY trading signals are needed !!!!

            ' Do the signals & plot...
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ' Run theaytsu function
    Private Sub RunSignals( _
                ByVal lStartRec As Integer, _
                ByVal lEndRec As Integer, _
                ByVal oDP As CNSDPBase, _
                ByVal oSignals As CSignalsBase, _
                 ByVal oIndicators As CIndicatorLibBase, _
                ByVal oPlot As CSystemPlotBase, _
                ByVal bPlot As Boolean)

        ' Step 1) Initizlize variables vars
        ' Step 2) Create indicator
        ' Step 3) If needed, plot and generate the values needed for plotting os event signals
        ' Step 4) Generate system signals for all uncalculated records (from the last calculated one onwards)
        ' Step 5) If needed (=indicator is plotted), optimize the plotting scale and plot

        '1]Set up some local variables and fill the Signal() variable values from the optimized values
        Dim lPoints As Integer

        Dim lNumRec As Integer
        Dim afCCI() As Single
        Dim lStartTrend, lEndTrend As Single
        Dim afScale(3) As Single
        Dim asScaleNames(3) As String

        ' Check Input
        ' Lets get some paramter values, just for clarity
        lPoints = CInt(mafParamValue(0))
        lNumRec = lEndRec - lStartRec + 1
        ' Leading records are not cut off by a length check. Instead, GenerateSignalsCCI skips
        ' leading CCI values equal to Single.MinValue.
        If lNumRec <= 0 Or lStartRec < 0 Then Exit Sub

        ' CCI Levels RANGE
        lStartTrend = -100 : lEndTrend = 100

        '2]Calculate Actual Value(s) and Derived Value(s)

        ' Calculate Actual Value(s)
        ' Check without noCalc feature - Start at the first valid record (lStartRec)

        If Not oIndicators.indCCI(lStartRec, lNumRec, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), lPoints, afCCI) Then Exit Sub

        ' Cacluate Derived Value(s) && 

        '3]Draw the indicator if necessary.
        'For Plotting purposes save the extreme high and low values
        Dim lStart As Integer = GenerateSignalsCCI(lStartTrend, lEndTrend, afCCI, oSignals, lStartRec, lEndRec)

        '5]Finally we draw the indicator !!
        If bPlot Then

            ' Draw special thresholds and horizonal lines!
            afScale(0) = lStartTrend
            ' Only the -100, +100 and 0 lines go into the scale, and the count 3 passed below must
            ' match.
            afScale(1) = lEndTrend
            asScaleNames(0) = System.Math.Round(CDbl(lStartTrend)).ToString() : asScaleNames(1) = Math.Round(CDbl(lEndTrend)).ToString()
            afScale(2) = 0 : asScaleNames(2) = CStr(0)

            ' Draw scale and indicator
            oPlot.PlotFullScaleCustom(3, afScale, asScaleNames, afCCI, afCCI, True, oPlot.Palette(enuPCDPalette.enuPalScale))
            ' lStart is the first record whose CCI is not Single.MinValue, or 0 if there is none.
            ' CreatePlot always passes lStartRec = 0, so the line starts at that record.
            oPlot.PlotFullIndicator((lStartRec + lStart), lEndRec, afCCI, manLineColor(0), manLineStyle(0), manLineWidth(0), afCCI, afCCI)

            ' Draw the indicators signals 
            oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afCCI, afCCI)

        End If

    End Sub

    ' Generation of Signals

    Private Shared Function GenerateSignalsCCI( _
                   ByVal fLevel1 As Single, _
                   ByVal flevel2 As Single, _
                   ByRef afData() As Single, _
                   ByVal oSignals As CSignalsBase, _
                   ByVal lStartRec As Integer, _
                   ByVal lEndRec As Integer) As Integer

        ' bDidItP marks a signal on the current bar. bDidItA then blocks both signals on the next
        ' bar only.
        Dim bAllowLong, bAllowShort, bDidItA, bDidItP As Boolean
        Dim lLastSignal, lRec, lStartIndex As Integer
        Dim fLastRec As Single

        ' First signals can always occur - so we allow it and turn it off when signal occurs
        Dim bIgnoreSignals As Boolean = True

        ' Initialize bools to show last signal type...
        bAllowLong = False
        bAllowShort = False
        bDidItA = False
        bDidItP = False
        lLastSignal = enuSignals.enuSignalsNone

        lStartIndex = 0
        For lRec = lStartRec To lEndRec
            ' Leading values equal to Single.MinValue are skipped. The first other value seeds
            ' fLastRec, and no signal falls on it.
            If afData(lRec) <> Single.MinValue Then
                Exit For
            End If
        Next

        If lRec <= lEndRec Then
            fLastRec = afData(lRec)
            lStartIndex = lRec
            lRec += 1
        Else
            ' If every value is Single.MinValue, there are no signals and 0 is returned as the
            ' start index.
            Return lStartIndex
        End If

        Do While lRec <= lEndRec

            ' NOTE: We check for the opposite signal and unlock allow signals for BOTH BUY and SELL
            ' in case the long/SHORT signals are set to False !!!

            If bDidItA = False AndAlso bAllowLong = True AndAlso fLastRec <= fLevel1 AndAlso afData(lRec) > fLevel1 Then
                ' BUY SIGNAL
                bDidItP = True
                ' The marker sits on the band value, not the CCI value. The tests use <= on the
                ' previous value, so -100 followed by -95 counts as a crossing.
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, fLevel1, enuPCDChartZone.enuChartZoneSystemPlot)
                lLastSignal = enuSignals.enuSignalsLong
                bAllowLong = False
                bAllowShort = True

            ElseIf bDidItA = False AndAlso bAllowShort = True AndAlso fLastRec >= flevel2 AndAlso afData(lRec) < flevel2 Then
                ' SELL SIGNAL
                bDidItP = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, flevel2, enuPCDChartZone.enuChartZoneSystemPlot)
                lLastSignal = enuSignals.enuSignalsShort
                bAllowLong = True
                bAllowShort = False

            ElseIf fLastRec >= fLevel1 AndAlso afData(lRec) < fLevel1 Then
                ' Allow SHORT SIGNAL is already locked BUT we need to unlock
                ' Allow BUY signal ...
                If lLastSignal = enuSignals.enuSignalsLong OrElse bIgnoreSignals = True Then
                    ' A downward crossing of fLevel1 re-arms buys only after a buy or on the first
                    ' crossing. DB_None then stops the other band's crossing from re-arming until
                    ' the next signal.
                    lLastSignal = enuSignals.enuSignalsNone
                    bAllowLong = True
                    bIgnoreSignals = False
                End If

            ElseIf fLastRec <= flevel2 AndAlso afData(lRec) > flevel2 Then
                ' Allow BUY SIGNAL is already locked BUT we need to unlock
                ' Allow SHORT signal ...
                If lLastSignal = enuSignals.enuSignalsShort OrElse bIgnoreSignals = True Then
                    lLastSignal = enuSignals.enuSignalsNone
                    bAllowShort = True
                    bIgnoreSignals = False
                End If
            End If

            ' Restart if need be...
            If bDidItP = True Then
                ' Example: a sell at record 40 blocks signals at 41, and 42 can signal again.
                ' Crossings still re-arm during the blocked bar.
                bDidItA = True
                bDidItP = False
            ElseIf bDidItA = True Then
                bDidItA = False
            End If

            fLastRec = afData(lRec)
            lRec += 1

        Loop

        ' The returned index is an absolute record number, not an offset from lStartRec.
        Return lStartIndex

    End Function

End Class
