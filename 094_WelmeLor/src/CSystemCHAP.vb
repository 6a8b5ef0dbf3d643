Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Trading system that signals on Chaikin oscillator peaks outside a band symmetric around zero. It
''' buys when the oscillator turns up from below -CLevel and sells when it turns down from above
''' +CLevel.
''' </summary>
Public Class CSystemCHAP
    Inherits CSystemBase        ' IMPORTANT: You need this, or create your own implementation if inheriting from CSystemXBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..0).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("Chaikin Level Peak", "CHAP", "Chaikin oscillator peaks outside a band around zero")
        InitializeDisplaySettings(1, New String() {"Chaikin"})
        InitializeParameters(1, New String() {"Level"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat}, _
            New Single() {0})
    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String

        Get

            Dim sNativeInfo As String = String.Empty

            Try

                AdvisorText = "a Chaikin Level Peak"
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
    ''' Fixed warm-up of 25 records; CLevel does not affect it. After a logged error the result is
    ''' 0.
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

            ' Translated function: CHAP(CLevel)
            WarmupPeriod = 25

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

        ' Check inputs...
        Dim fLevelL, fLevelH As Single

        Dim lNumRec As Integer
        Dim afChaikin() As Single
        Dim fMax, fMin As Single

        Dim afScale(4) As Single
        Dim asScaleNames(4) As String

        ' Lets get some variable values, just for clarity
        fLevelL = mafParamValue(0) * -1
        ' The band is symmetric, e.g. CLevel 500 gives -500 and +500.
        fLevelH = mafParamValue(0)

        ' Get number of records 
        lNumRec = lEndRec - lStartRec + 1
        ' An empty, reversed or negative range returns before the oscillator is computed.
        If lNumRec <= 0 OrElse lEndRec < 0 OrElse lStartRec < 0 OrElse lStartRec > lEndRec Then Exit Sub

        ' Calculate Chaikin Index...
        If oIndicators.indChaikinOsc(lStartRec, lNumRec, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), oDP.ArrVolume(), afChaikin) Then

            ' Generate trend
            GenerateSignalsCHAP(lStartRec, lEndRec, fLevelL, fLevelH, afChaikin, oSignals)

            ' Plot also if necessary
            If bPlot Then

                ' Get the plot range
                Dim lStart As Integer = GetStartIndex(afChaikin)
                fMin = oIndicators.indMin(lStart, (lNumRec - lStart), afChaikin)
                fMax = oIndicators.indMax(lStartRec, lNumRec, afChaikin)
                ' A flat series would give a zero-height scale, so it is widened by 1 each way,
                ' e.g. 3 and 3 become 2 and 4. In this single-line If, both assignments are
                ' conditional.
                If fMin = fMax Then fMin = fMin - 1 : fMax = fMax + 1

                ' Put together lowe thrshold, sm_index and high threshold for later autoscaling
                afScale(0) = fLevelL : asScaleNames(0) = CStr(fLevelL)
                afScale(1) = 0 : asScaleNames(1) = CStr(0)
                afScale(2) = fLevelH : asScaleNames(2) = CStr(fLevelH)
                ' Min and max go in with blank names, so the scale spans the data as well as the
                ' three labelled band lines. The count 5 below must match.
                afScale(3) = fMin : asScaleNames(3) = ""
                afScale(4) = fMax : asScaleNames(4) = ""

                ' Draw scale and indicator
                oPlot.PlotFullScaleCustom(5, afScale, asScaleNames, afChaikin, afChaikin, True, oPlot.Palette(enuPCDPalette.enuPalScale))
                ' The line is drawn over the full range from lStartRec.
                oPlot.PlotFullIndicator(lStartRec, lEndRec, afChaikin, manLineColor(0), manLineStyle(0), manLineWidth(0), afChaikin, afChaikin)

                ' Draw the indicators signals 
                oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afChaikin, afChaikin)

            End If

        End If

    End Sub

    ' Generate Signals for a given Horizontal Line Indicator
    Private Shared Sub GenerateSignalsCHAP( _
                  ByVal lStartRec As Integer, _
                  ByVal lEndRec As Integer, _
                  ByVal fLevel1 As Single, _
                  ByVal fLevel2 As Single, _
                  ByRef afDest() As Single, _
                  ByVal oSignals As CSignalsBase)

        ' INPUT
        '  lStartRec   Start generation with this record
        '  lEndRec     End generation with this record
        '  lLevel1      My System Characteristic 1
        '  lLevel2      My System Characteristic 2
        '  afDest()    My Description
        '  oSignals    The Signals Object to write the signals to ...

        Dim fprevtop As Single
        ' bDidItL marks a signal on the current bar. bDidIt then blocks both signals on the
        ' following bar only.
        Dim bAllowLong, bAllowShort, bDidIt, bDidItL As Boolean
        Dim lLastSignal, lRec As Integer

        ' First signals can always occur - so we allow it and turn it off when signal occurs
        Dim bIgnoreSignals As Boolean = True

        ' INIT first values
        bAllowLong = False
        ' Both sides start disarmed. The first crossing of either band arms that side, and
        ' bIgnoreSignals lets it do so whatever lLastSignal holds.
        bAllowShort = False
        lLastSignal = enuSignals.enuSignalsNone ' Default is flat...

        ' Initialize the fPrevTop also here. This would not normally be needed (always set to defined value)
        ' but it allows for initialing bALlowLong/Short to false and the short/long signals will never
        ' occur before the indicator 'passes' the trend levels...
        lRec = lStartRec + 1 : If lRec > lEndRec Then Exit Sub
        ' The seed is taken from lStartRec + 1, so record lStartRec is never read and the first
        ' comparison is at lStartRec + 2. Fewer than three records give no signals.
        fprevtop = afDest(lRec)
        lRec += 1

        ' Make sure we have enough prices to work with...
        Do While lRec <= lEndRec

            ' NOTE: We check for the opposite signal and unlock allow signals for BOTH BUY and SELL
            ' in case the long/SHORT signals are set to False !!!

            ' CHAP(Clevel) Levels user defined
            If (bDidIt = False) AndAlso bAllowLong AndAlso (fprevtop < fLevel1) AndAlso (afDest(lRec) > fprevtop) Then
                ' All tests are strict, so a previous value exactly on fLevel1 neither fires a buy
                ' nor re-arms buys.
                bDidItL = True
                ' The marker is placed at this bar's oscillator value.
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, afDest(lRec), enuPCDChartZone.enuChartZoneSystemPlot)
                lLastSignal = enuSignals.enuSignalsLong
                bAllowLong = False
                ' After a buy only sells are armed. A new buy needs a downward crossing of fLevel1
                ' first.
                bAllowShort = True

            ElseIf (bDidIt = False) AndAlso bAllowShort AndAlso (fprevtop > fLevel2) AndAlso (afDest(lRec) < fprevtop) Then
                bDidItL = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, afDest(lRec), enuPCDChartZone.enuChartZoneSystemPlot)
                lLastSignal = enuSignals.enuSignalsShort
                bAllowLong = True
                bAllowShort = False

            ElseIf fprevtop > fLevel1 AndAlso afDest(lRec) < fLevel1 Then
                ' Allow BUY SIGNAL can become allowed again ...
                ' IMPORTANT: Regardless if long signals are allowed, that state MUST BE RESET, and that
                ' determines now the system behaves after an initial, often false pre-mature signal !!!
                If lLastSignal = enuSignals.enuSignalsLong OrElse bIgnoreSignals = True Then
                    ' Re-arming needs a buy as the last signal, or the first crossing. lLastSignal
                    ' then becomes DB_None, so the other band's crossing does nothing until the
                    ' next signal.
                    lLastSignal = enuSignals.enuSignalsNone
                    bAllowLong = True
                    bIgnoreSignals = False
                End If

            ElseIf fprevtop < fLevel2 AndAlso afDest(lRec) > fLevel2 Then
                ' Allow SHORT SIGNAL can become allowed again ...
                 If lLastSignal = enuSignals.enuSignalsShort OrElse bIgnoreSignals = True Then
                    lLastSignal = enuSignals.enuSignalsNone
                    bAllowShort = True
                    bIgnoreSignals = False
                End If

            End If

            ' Restart if need be...
            If bDidItL = True Then
                ' One-bar lockout: a signal at record 40 blocks 41, and 42 may signal again. Band
                ' crossings still re-arm on the blocked bar.
                bDidIt = True : bDidItL = False
            ElseIf bDidIt Then
                bDidIt = False
            End If

            ' Advance the array and increase the date counter...
            fprevtop = afDest(lRec)
            lRec += 1

        Loop

    End Sub

End Class
