Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Trading system that signals on Commodity Channel Index peaks. It buys when the index turns up
''' from below -100 and sells when it turns down from above +100. Each side is armed by a crossing
''' of its own band.
''' </summary>
Public Class CSystemCCIP
    Inherits CSystemBase        ' IMPORTANT: You need this, or create your own implementation if inheriting from CSystemXBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..0).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("CCI Peak", "CCIP", "Buys when the CCI turns up from below -100 and sells when it turns down from above +100")
        InitializeDisplaySettings(1, New String() {"CCI"})
        InitializeParameters(1, New String() {"Periods"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger}, _
            New Single() {14})
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try

                AdvisorText = "a Commodity Channel Index Peak"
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
    ''' Warm-up is twice the CCI lookback, e.g. a lookback of 14 gives 28. Math.Round and CInt both
    ''' round halves to even, so 14.5 gives 28 here and a lookback of 14 in RunSignals, which keeps
    ''' the two in step. After a logged error the result is 0.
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

            ' Translated function: CCIP( CPoint, CLevel )
            WarmupPeriod = CInt(System.Math.Round(CDbl(afMaxParm(0))) * 2)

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
        Dim lPoint As Integer

        Dim lNumRec As Integer
        Dim afCCI() As Single
        ' The bands are fixed at -100 and +100; only the lookback comes from the parameters.
        Dim lStartCLevel, lEndCLevel As Integer
        Dim afScale(4) As Single
        Dim asScaleNames(4) As String

        ' Check Input
        ' Lets get some paramter values, just for clarity
        lPoint = CInt(mafParamValue(0)) ' number periods to check for CCI Peak

        lNumRec = lEndRec - lStartRec + 1
        If lNumRec <= 0 Or lPoint < 1 Then Exit Sub

        ' Make sure we have enough prices to work with...
        If ((lStartRec + lPoint * 2) - 1 > lEndRec) Then
            ' With fewer than lPoint * 2 records from lStartRec, nothing is computed or plotted.
            ' E.g. lStartRec 0 and lPoint 14 need lEndRec of at least 27.
            Exit Sub
        End If

        ' Set the allowable range of the peak!
        lStartCLevel = -100
        lEndCLevel = 100

        '2]Calculate Actual Value(s) and Derived Value(s)

        ' Calculate Actual Value(s)
        ' Check without noCalc feature - Start at the first valid record (lStartRec)

        If Not oIndicators.indCCI(lStartRec, lNumRec, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), lPoint, afCCI) Then Exit Sub

        ' Cacluate Derived Value(s) && 

        '3]Draw the indicator if necessary.
        'For Plotting purposes save the extreme high and low values

        '4]Generate Signals
        GenerateSignalsCCIP(((lStartRec + lPoint * 2) - 1), lEndRec, lStartCLevel, lEndCLevel, afCCI, oSignals)

        '5]Finally we draw the indicator !!
        If bPlot Then

            ' First get optimal scale
            Dim lStart As Integer = GetStartIndex(afCCI)
            ' The minimum is taken from lStartRec + lStart onward, so records before the start
            ' index do not set the lower scale bound.
            Dim fMin As Single = CSng(oIndicators.indMin((lStartRec + lStart), (lNumRec - lStart), afCCI))
            Dim fMax As Single = oIndicators.indMax(lStartRec, lNumRec, afCCI)

            ' Draw special thresholds and horizonal lines!
            afScale(0) = lStartCLevel : asScaleNames(0) = CStr(lStartCLevel)
            afScale(1) = 0.0F : asScaleNames(1) = CStr(0)
            afScale(2) = lEndCLevel : asScaleNames(2) = CStr(lEndCLevel)
            ' Min and max go in with blank names, so the scale spans the data as well as the three
            ' labelled lines.
            afScale(3) = fMin : asScaleNames(3) = ""
            afScale(4) = fMax : asScaleNames(4) = ""

            ' Draw scale and indicator
            oPlot.PlotFullScaleCustom(5, afScale, asScaleNames, afCCI, afCCI, True, oPlot.Palette(enuPCDPalette.enuPalScale))
            oPlot.PlotFullIndicator((lStartRec + lStart), lEndRec, afCCI, manLineColor(0), manLineStyle(0), manLineWidth(0), afCCI, afCCI)

            ' Draw the indicators signals 
            oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afCCI, afCCI)

        End If

    End Sub

    ' Generation of Signals

    Private Shared Sub GenerateSignalsCCIP( _
                  ByVal lStartRec As Integer, _
                  ByVal lEndRec As Integer, _
                  ByVal lLevel1 As Integer, _
                  ByVal lLevel2 As Integer, _
                  ByRef afDest() As Single, _
                  ByVal oSignals As CSignalsBase)

        ' INPUT
        '  lStartRec   Start generation with this record
        '  lEndRec     End generation with this record
        '  lLevel1      My System Characteristic 1
        '  lLevel2      My System Characteristic 2
        '  afDest()    My Description
        '  oSignals    The Signals Object to write the signals to ...

        Dim fPrevTop As Single
        ' bDidItL marks a signal on the current bar. bDidIt then blocks both signals on the
        ' following bar only.
        Dim bAllowLong, bAllowShort, bDidIt, bDidItL As Boolean
        Dim lLastSignal, lRec As Integer

        ' First signals can always occur - so we allow it and turn it off when signal occurs
        Dim bIgnoreSignals As Boolean = True

        ' CCI Peaks Functions
        bAllowLong = False
        ' Both sides start disarmed. The first band crossing arms one side, and bIgnoreSignals
        ' lets that crossing arm it whatever lLastSignal holds.
        bAllowShort = False
        lLastSignal = enuSignals.enuSignalsNone  ' Default is flat...

        ' Initialize the fPrevTop also here. This would not normally be needed (always set to defined value)
        ' but it allows for initialing bALlowLong/Short to false and the short/long signals will never
        ' occur before the indicaor 'passes' the trend levels...
        lRec = lStartRec
        ' fPrevTop is seeded from lStartRec, so no signal can fall on that record; the first
        ' comparison is at lStartRec + 1.
        fPrevTop = afDest(lRec)
        lRec += 1

        ' Now generate the real signals...
        Do While lRec <= lEndRec

            ' NOTE: We check for the opposite signal and unlock allow signals for BOTH BUY and SELL
            ' in case the long/SHORT signals are set to False !!!

            ' CCI Peaks...
            If ((bDidIt = False) AndAlso (afDest(lRec) > fPrevTop) AndAlso (fPrevTop < lLevel1)) And bAllowLong Then
                bDidItL = True
                ' The marker is placed at this bar's CCI value.
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, afDest(lRec), enuPCDChartZone.enuChartZoneSystemPlot)
                lLastSignal = enuSignals.enuSignalsLong
                bAllowLong = False
                ' After a buy only a sell is armed. Another buy needs the index to cross down
                ' through lLevel1 first.
                bAllowShort = True

            ElseIf ((bDidIt = False) AndAlso (afDest(lRec) < fPrevTop) AndAlso (fPrevTop > lLevel2)) And bAllowShort Then
                bDidItL = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, afDest(lRec), enuPCDChartZone.enuChartZoneSystemPlot)
                lLastSignal = enuSignals.enuSignalsShort
                bAllowLong = True
                bAllowShort = False

            ElseIf fPrevTop > lLevel1 AndAlso afDest(lRec) < lLevel1 Then
                ' A downward crossing re-arms buys only after a buy or on the first crossing. It
                ' leaves lLastSignal at DB_None, so a crossing of the other band then changes
                ' nothing until the next signal.
                If lLastSignal = enuSignals.enuSignalsLong OrElse bIgnoreSignals Then
                    lLastSignal = enuSignals.enuSignalsNone
                    bAllowLong = True
                    bIgnoreSignals = False
                End If

            ElseIf fPrevTop < lLevel2 AndAlso afDest(lRec) > lLevel2 Then
                If lLastSignal = enuSignals.enuSignalsShort OrElse bIgnoreSignals Then
                    lLastSignal = enuSignals.enuSignalsNone
                    bAllowShort = True
                    bIgnoreSignals = False
                End If

            End If

            ' Restart if need be...
            If bDidItL = True Then
                ' Example: a buy at record 40 blocks signals at 41, and 42 can signal again. Band
                ' crossings still re-arm during the blocked bar.
                bDidIt = True
                bDidItL = False
            ElseIf bDidIt Then
                bDidIt = False
            End If

            ' Advance the array and increase the date counter...
            fPrevTop = afDest(lRec)
            lRec += 1

        Loop

    End Sub

End Class
