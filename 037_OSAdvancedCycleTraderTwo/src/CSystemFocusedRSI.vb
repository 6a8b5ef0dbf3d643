Imports System.Drawing
Imports EldeLin

''' <summary>
''' Timer-class system over an adaptive RSI of closing prices with four parameters (Min Periods, Max
''' Periods, Low Level, High Level). It draws one line on a fixed 0 to 100 scale with the two levels
''' marked.
''' </summary>
Public Class CSystemFocusedRSI : Inherits CSystemBase


    '* Description: Constructor
    Sub New()

        Dim asParamDescription(), sDescription As String
        Dim aColors() As System.Drawing.Color
        Dim aStyles() As enuLineStyle
        Dim abShowInFilterList() As Boolean
        Dim aenuTypes() As enuParamType
        Dim aDefaultVal(), aMinVal(), aMaxVal(), aStepVal() As Single
        Dim aDisplayMin(), aDisplayMax() As Single

        '                                          Description of the system
        '--------------------------------------------------------------------------------
        sDescription = "This system trades when the Adaptive Relative Strength Indicator " & _
                       "crosses through +30 to the upside (long) and +70 to the downside (short).  " & _
                       "The levels and periods for the Adaptive RSI calculation can be optimized."

        '                                          Colors of Components 
        '--------------------------------------------------------------------------------
        ReDim aColors(0)                            ' Redimension array to number of components 
        aColors(0) = Color.DarkOrange


        '                                          Line Width and Style of Components
        '--------------------------------------------------------------------------------
        ReDim aStyles(0)
        aStyles(0) = enuLineStyle.enuLineStyleSolid

        '                                          System Parameters
        '--------------------------------------------------------------------------------
        ReDim asParamDescription(3)                   ' Redimension arrays
        ' Parallel arrays: index i describes parameter i, so all need the upper bound 3 for four
        ' parameters.
        ReDim aenuTypes(3)
        ReDim aDefaultVal(3)                          ' to the number of parameters
        ReDim aMinVal(3)
        ReDim aMaxVal(3)
        ReDim aStepVal(3)
        ReDim abShowInFilterList(3)
        ReDim aDisplayMin(3)
        ReDim aDisplayMax(3)

        ' Order must match RunSignals: 0 and 1 are the adaptive periods, 2 is passed as fLevel1
        ' and 3 as fLevel2.
        asParamDescription(0) = "Min Periods"         ' Short Periods (Used to Construct Adaptive RSI)
        aenuTypes(0) = enuParamType.enuParamTypeInteger
        aDefaultVal(0) = 6                          'NOTE THAT DEFAULT VALUE IS FOR LOW VOLATILITY MARKET
        aMinVal(0) = 5
        aMaxVal(0) = 21
        aStepVal(0) = 4
        abShowInFilterList(0) = False
        aDisplayMin(0) = 1
        aDisplayMax(0) = 100

        asParamDescription(1) = "Max Periods"         ' Long Periods (Used to Construct ARSI)
        aenuTypes(1) = enuParamType.enuParamTypeInteger
        aDefaultVal(1) = 50
        aMinVal(1) = 10
        aMaxVal(1) = 100
        aStepVal(1) = 8
        abShowInFilterList(1) = False
        aDisplayMin(1) = 2
        aDisplayMax(1) = 100

        asParamDescription(2) = "Low Level"            ' Low Level for ARSI 
        aenuTypes(2) = enuParamType.enuParamTypeFloat
        aDefaultVal(2) = 30
        aMinVal(2) = 1
        aMaxVal(2) = 30
        aStepVal(2) = 5
        abShowInFilterList(2) = False
        aDisplayMin(2) = 5
        aDisplayMax(2) = 40

        asParamDescription(3) = "High Level"           ' Upper Level for ARSI
        aenuTypes(3) = enuParamType.enuParamTypeFloat
        aDefaultVal(3) = 70
        aMinVal(3) = 1
        aMaxVal(3) = 70
        aStepVal(3) = 10
        abShowInFilterList(3) = False
        aDisplayMin(3) = 60
        aDisplayMax(3) = 95

        MyBase.InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        MyBase.InitializeDescription("Focused Relative Strength Index System", "FRSI", sDescription)
        ' One component, matching the single entries in aColors and aStyles.
        MyBase.InitializeDisplaySettings(1, Nothing, aColors, aStyles)
        MyBase.InitializeParameters(asParamDescription.Length, asParamDescription, aenuTypes, aDefaultVal)
        MyBase.InitializeParameterDisplaySettings(aDisplayMin, aDisplayMax)
        MyBase.InitializeOptimization(aMinVal, aMaxVal, aStepVal, abShowInFilterList)

    End Sub


    '* Description: Adds text to make the "AdvisorText" which comes together
    '*              to read "The advisor plots (AdvisorText)"
    Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Focused RSI Signal"
        End Get
    End Property


    '* Description: Calculates the minimum number of data points required
    '*              before indicators can be calculated.
    Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' Equals Max Periods; RunSignals itself needs more than that, so Max Periods 50 requires
        ' at least 51 records.
        Return CInt(afMaxParm(1))

    End Function


    '* Description: Returns False if the parameters will be incompatible
    '*              with the system because no trades can be generated.
    Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Checks use CInt, as RunSignals does.
        If CInt(mafParamValue(0)) < 1 Then
            sErrorDescription = "Min Periods cannot be less than one (1)."
            Return False
        End If

        If CInt(mafParamValue(1)) < 2 Then
            sErrorDescription = "Max Periods cannot be less than two (2)."
            Return False
        End If

        If CInt(mafParamValue(0)) >= CInt(mafParamValue(1)) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
            Return False
        End If

        Return True
    End Function


    '* Description: Generates buy/sell signals
    Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub


    '* Description: Plots up to 2 indicators
    Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub


    '* Description: Run Filter.  
    '*              It uses the parameter values from "mafParamvalue"
    Private Overloads Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

        Dim oIndicatorLib As New CACT2IndicatorLib    ' Use of the Standard Indicator Library
        Dim afArsi() As Single                        ' Adaptive RSI indicator
        Dim lNumRec As Integer                      ' Number of records to create for indicator(s)
        Dim lAdaptivePeriodMin As Integer           ' Control parameters
        Dim lAdaptivePeriodMax As Integer
        Dim fLevel1 As Single
        Dim fLevel2 As Single                         ' Upper level of adaptive RSi to generate the sell signal
        Dim aLevel(2) As Single                     ' Array with the levels that will appear in the plot
        Dim aLabel(2) As String                     ' Array with the labels corresponding to the levels that will appear in the plot
        Dim lLeadBars As Integer                    ' Number of records before the signal returns 1
        Dim lRecordNum As Integer

        lAdaptivePeriodMin = CInt(mafParamValue(0))   ' Assign controls parameters
        lAdaptivePeriodMax = CInt(mafParamValue(1))
        fLevel1 = mafParamValue(2)                    ' Low RSI level 
        fLevel2 = mafParamValue(3)                    ' High RSI level
        lNumRec = lEndRec - lStartRec + 1

        ' Exits with no signals or plot unless the range holds more records than Max Periods.
        If lNumRec <= 0 Or lNumRec <= lAdaptivePeriodMax Then Exit Sub

        ' Calculate Indicators ------------------------------------------------------------

        If Not oIndicatorLib.indFocusedRelStrengthIndex(lStartRec, lNumRec, lAdaptivePeriodMin, lAdaptivePeriodMax, oDP.ArrClose, afArsi) Then Exit Sub

        ' Generate Signals -------------------------------------------------------------

        lLeadBars = GenerateSignalsRSI(fLevel2, fLevel1, afArsi, oSignals, lStartRec, lEndRec, lAdaptivePeriodMax)


        ' Plot Indicators  ----------------------------------------------------------------

        If bPlot Then

            Dim arsiHigh() As Single
            Dim arsiLow() As Single
            ' Sized to lEndRec so every plotted index is valid. arsiLow keeps its default 0 and
            ' arsiHigh is set to 100, fixing the scale at 0 to 100.
            ReDim arsiLow(lEndRec)
            ReDim arsiHigh(lEndRec)

            For lRecordNum = lStartRec To lEndRec
                arsiHigh(lRecordNum) = 100
            Next lRecordNum

            aLevel(0) = fLevel1
            ' Labels are not rounded: 27.5 is shown as "27.5".
            aLabel(0) = fLevel1.ToString()
            aLevel(1) = fLevel2
            aLabel(1) = fLevel2.ToString()

            oPlot.PlotFullScaleCustom(2, aLevel, aLabel, arsiLow, arsiHigh, False, oPlot.Palette(enuPCDPalette.enuPalScale))
            ' Drawing starts at lStartRec + lLeadBars, skipping the records cleared in
            ' GenerateSignalsRSI.
            oPlot.PlotFullIndicator(lStartRec + lLeadBars, lEndRec, afArsi, manLineColor(0), manLineStyle(0), manLineWidth(0), arsiLow, arsiHigh)
            oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afArsi, afArsi)

        End If

    End Sub


    '* Description: This is a suggested code to generate signals
    Private Shared Function GenerateSignalsRSI(ByVal lLevel1 As Single, ByVal lLevel2 As Single, ByRef afData() As Single, ByVal oSignals As CSignalsBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal lPeriods As Integer) As Integer

        ' Writes into afData: records lStartRec through lStartRec + lPeriods - 2 are set to
        ' Single.MinValue, and the plot shows them as empty. With lStartRec 0 and lPeriods 50 that
        ' is records 0 to 48. Returns the absolute index of the first real value, or 0 if none.
        Dim lLeadBars As Integer
        Dim lRecordNum As Integer

        ' Dealing with Bars at the beginning of the file when ARSI is not calculated

        lRecordNum = lStartRec

        While (lRecordNum <= lEndRec) And (lRecordNum < lStartRec + lPeriods - 1)
            afData(lRecordNum) = Single.MinValue
            lRecordNum = lRecordNum + 1
        End While

        ' Setting LeadBar equal to the first value different than single.MinValue. It has to be less than lEndRec

        For lRecordNum = (lStartRec + lPeriods - 1) To lEndRec
            ' Searching starts at lStartRec + lPeriods - 1, the first record not cleared above.
            If (afData(lRecordNum) <> Single.MinValue) Then
                Exit For
            End If
        Next lRecordNum

        ' When no value is found, lRecordNum is lEndRec + 1, so the signal loop is skipped.
        If lRecordNum <= lEndRec Then
            lLeadBars = lRecordNum
            lRecordNum = lRecordNum + 1
        End If

        ' Generating Signals based on 2 levels

        While lRecordNum <= lEndRec

            ' Sell when the line falls from at or above High Level to below it, buy when it rises
            ' from at or below Low Level to above it. With High Level 70, a move from 71 to 69
            ' sells at 70. ElseIf gives at most one signal per record.
            If (afData(lRecordNum) < lLevel1 And afData(lRecordNum - 1) >= lLevel1) Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRecordNum, lLevel1, enuPCDChartZone.enuChartZoneSystemPlot)
            ElseIf (afData(lRecordNum) > lLevel2 And afData(lRecordNum - 1) <= lLevel2) Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRecordNum, lLevel2, enuPCDChartZone.enuChartZoneSystemPlot)
            End If

            lRecordNum = lRecordNum + 1
        End While

        Return lLeadBars

    End Function


End Class
