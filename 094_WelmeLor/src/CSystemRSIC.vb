' Turns closing prices into RSI crossover signals and, on request, draws the RSI on a fixed 0 to
' 100 scale with its two level lines. CreateSignals and CreatePlot both delegate to RunSignals,
' the first over the host's record range without drawing and the second over every record with
' drawing, each behind the same native-exception filter. RunSignals reads the three parameters and
' has the indicator library fill the RSI array. It hands that array to GenerateSignalsRSI, which
' walks it once, adds signals to oSignals and returns the index where the drawn line begins.
Imports EldeLin
Public Class CSystemRSIC
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("RSI Crossover", "RSIC", "Buys when the RSI rises back above the lower level and shorts when it falls back below the upper level")
        InitializeDisplaySettings(1, New String() {"RSI"})
        ' The order given here makes mafParamValue(0) the RSI period and mafParamValue(1) and (2)
        ' the lower and upper levels read in RunSignals; the defaults are 14, 30 and 70.
        InitializeParameters(3, New String() {"Periods", "Lower Level", "Upper Level"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
            New Single() {14, 30, 70})
    End Sub

#Region " Configuration "

#Region " AdvisorText "

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sStackTrace As String = String.Empty
            ' Only exceptions for which FilterNativeException returns True reach LogError; any
            ' other propagates to the caller, and each overridden member below uses the same
            ' wrapper.
            Try
                Return "a RSI Crossover"
            Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
                EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
            End Try
        End Get
    End Property

#End Region

#Region " WarmupPeriod "

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sStackTrace As String = String.Empty
        ' The warmup is slot 0 of afMaxParm, the period slot, converted by CInt, which rounds
        ' halves to even, so 14.5 gives 14.
        Try
            '* Returns Period 1 (lookback Period) ;
            Return CInt(afMaxParm(0))
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
        End Try
    End Function

#End Region

#End Region

#Region " CreateSignals "

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sStackTrace As String = String.Empty
        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
        End Try
    End Sub

#End Region

#Region " CreatePlot "

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sStackTrace As String = String.Empty
        Try
            ' The start is the literal 0, so the plot covers records 0 through NumRec - 1 and
            ' lStartRec + lStartIdxForSig in RunSignals equals the index GenerateSignalsRSI
            ' returns.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch oEx As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            EldeLin.modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sStackTrace, False)
        End Try
    End Sub

#End Region

#Region " RunSignals "

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        Dim afDest() As Single
        Dim lSigPeriod As Integer
        Dim lPeriods As Integer
        Dim lLevel1, lLevel2 As Single
        Dim lStartIdxForSig As Integer
        Dim astrLevelText(2) As String
        Dim alngLevels(2) As Single

        lPeriods = CInt(mafParamValue(0))

        lLevel1 = mafParamValue(1)
        lLevel2 = mafParamValue(2)
        lSigPeriod = lEndRec - lStartRec + 1
        ' The range must hold more records than the period: with period 14 and start 0, end 13
        ' gives 14 records and nothing happens, while end 14 gives 15 and the RSI is computed.
        If lSigPeriod <= 0 Or lSigPeriod <= lPeriods Then
            '* Insufficient Period to process Signal *
        Else
            '* Calculate the RSI Indicator *
            If oIndicators.indRelStrengthIndex(lStartRec, lSigPeriod, oDP.ArrClose, lPeriods, afDest) Then
                ' Signals and drawing happen only when indRelStrengthIndex reports success; the
                ' value returned is an absolute record index, or 0 when GenerateSignalsRSI finds
                ' no usable reading.
                lStartIdxForSig = GenerateSignalsRSI(lLevel1, lLevel2, afDest, oSignals, lStartRec, lEndRec, lPeriods)

                '* Plot the Indicator on the chart *
                If bPlot Then
                    '* Create Full Size Array *
                    Dim afDestMin(lEndRec) As Single       '* RSI Indicator *
                    ' Both arrays hold lEndRec + 1 elements; the minimum stays 0 and the maximum
                    ' becomes 100 across the range, so the scale does not follow the RSI values.
                    Dim afDestMax(lEndRec) As Single       '* RSI Indicator *
                    '* Initialize Full Size Array *
                    Dim lStep As Integer
                    For lStep = lStartRec To lEndRec
                        afDestMax(lStep) = 100
                    Next lStep

                    '* Set the Levels to the Level Parameters *
                    alngLevels(0) = lLevel1
                    astrLevelText(0) = lLevel1.ToString()
                    alngLevels(1) = lLevel2
                    astrLevelText(1) = lLevel2.ToString()
                    '* Plot the Scale  *
                    oPlot.PlotFullScaleCustom(2, alngLevels, astrLevelText, afDestMin, afDestMax, False, oPlot.Palette(enuPCDPalette.enuPalScale))
                    '* Plot the Indicator  *
                    oPlot.PlotFullIndicator(lStartRec + lStartIdxForSig, lEndRec, afDest, manLineColor(0), manLineStyle(0), manLineWidth(0), afDestMin, afDestMax)
                    '* Plot the Signals  *
                    oPlot.PlotFullSignals(oSignals, afDest, afDest)
                End If
            End If
        End If
    End Sub

#End Region


#Region " GenerateSignalsRSI "

    ''' <summary>
    ''' Arms a direction when the RSI leaves a zone and signals when it returns: a fall through the
    ''' lower level arms bMarketWasShort and the next rise back through it adds a long, while a rise
    ''' through the upper level arms bMarketWasLong and the next fall back adds a short. The first
    ''' crossing of either kind arms regardless; after that a level re-arms only when the last
    ''' signal came from that same level.
    ''' </summary>
    Private Shared Function GenerateSignalsRSI( _
    ByVal lLevel1 As Single, _
    ByVal lLevel2 As Single, _
    ByRef afData() As Single, _
    ByVal oSignals As EldeLin.CSignalsBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
    ByVal lPeriods As Integer) As Integer

        '* Variables *
        Dim i As Integer
        Dim lRSI As Single
        Dim bFirstSig As Boolean = True
        Dim bMarketWasShort As Boolean = False
        Dim bMarketWasLong As Boolean = False
        Dim bWasSig As Boolean = False
        Dim bSignal As Boolean = False
        Dim lWasSig As Integer = 0
        Dim lPrevRSI As Single = 0
        Dim lStartIdxForSig As Integer = 0

        '* Run the signal *
        '15/06/2009: Re-initialize the array elements that go to zero value in ZeroValuesForDisplay  Function 
        i = lStartRec
        ' Marks the first lPeriods - 1 records of the range with Single.MinValue, indices 0 to 12
        ' for period 14 and start 0, stopping at lEndRec when the range is shorter.
        Do While i <= lEndRec And i < lStartRec + lPeriods - 1
            afData(i) = Single.MinValue
            i += 1
        Loop

        '* The Signal Start Index is start of first non zero value + Warmup Period
        For i = (lStartRec + lPeriods - 1) To lEndRec
            ' The scan starts just past the marked records; if every value equals Single.MinValue
            ' the For leaves i at lEndRec + 1 and the function returns 0.
            If afData(i) <> Single.MinValue Then
                Exit For
            End If
        Next i
        '* At this point i has that non zero ie start of where signal will start
        If i > lEndRec Then Exit Function 'No Way signal not able to find a non zero value

        lPrevRSI = afData(i)
        lStartIdxForSig = i
        i += 1

        '* Run the signal
        For i = i To lEndRec
            lRSI = afData(i)  '* Get RSI Today

            ' Trace with lower level 30 and readings 35, 28, 32: 28 is a first fall below 30 and
            ' arms bMarketWasShort, then 32 rises back above it and a long is added at that
            ' record.
            If Not bWasSig And _
               lRSI > lLevel1 And lPrevRSI <= lLevel1 And bMarketWasShort Then
                '* Exit Short Position and Enter Long
                bSignal = True
                ' The crossed level, not the RSI reading, is passed as the signal's value.
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, i, lLevel1, enuPCDChartZone.enuChartZoneSystemPlot)
                lWasSig = 1
                bMarketWasShort = False
                ' bMarketWasLong is set here, so a later fall back through the upper level can add
                ' a short without a separate arming crossing.
                bMarketWasLong = True

            ElseIf Not bWasSig And _
               lRSI < lLevel2 And lPrevRSI >= lLevel2 And bMarketWasLong Then
                '* Exit Long Position and Enter Short
                bSignal = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, i, lLevel2, enuPCDChartZone.enuChartZoneSystemPlot)
                lWasSig = 2
                bMarketWasLong = False
                bMarketWasShort = True

            ElseIf lPrevRSI >= lLevel1 And lRSI < lLevel1 Then  '* Cross of Buy Level
                If lWasSig = 1 Or bFirstSig Then
                    lWasSig = 0
                    bMarketWasShort = True
                    bFirstSig = False
                End If
            ElseIf lPrevRSI <= lLevel2 And lRSI > lLevel2 Then  '* Cross Sell Level
                If lWasSig = 2 Or bFirstSig Then
                    lWasSig = 0
                    bMarketWasLong = True
                    bFirstSig = False
                End If
            End If
            ' bWasSig stays True for exactly the one record after a signal, so the two signal
            ' branches cannot fire on consecutive records, though the arming branches still run on
            ' that record.
            If bSignal Then
                bWasSig = True
                bSignal = False
            ElseIf bWasSig Then
                bWasSig = False
            End If
            lPrevRSI = afData(i)
        Next i
        Return lStartIdxForSig
    End Function

#End Region

End Class '* CSystemRSIC 
