Imports System.Drawing
Imports EldeLin

''' <summary>
''' Timer-class system over an adaptive CCI built from high, low and close. It has three parameters
''' (Min Periods, Max Periods, Level) and draws one CCI line with levels at minus and plus Level and
''' a zero line.
''' </summary>
Public Class CSystemFocusedCCI : Inherits CSystemBase

    '     Generates Signals
    '///////////////////////////////////////////////////////////////////////////////////
    '     Inputs
    '       lStartRec                   First record to generate signals for
    '       lEndRec                     Last record to generate signals for
    '       oDP                         Price data
    '       oIndicators                 Indicator library object
    '     Outputs
    '       oSignals                    returns the generated signals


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
        sDescription = "Crossings from above +100 to the downside constitute a short " & _
                       "and crossings from below -100 to the upside constitute a long.  " & _
                       "The period used for Adaptive CCI and crossover levels can be optimized."


        '                                          Colors of Components 
        '--------------------------------------------------------------------------------
        ReDim aColors(1)                            ' Redimension array to number of components 
        ' Index 0 is the color RunSignals uses for the CCI line.
        aColors(0) = Color.Blue
        aColors(1) = Color.DarkOrange


        '                                          Line Width and Style of Components
        '--------------------------------------------------------------------------------
        ReDim aStyles(1)                            ' Line style for CCI and Trigger 
        aStyles(0) = enuLineStyle.enuLineStyleSolid
        aStyles(1) = enuLineStyle.enuLineStyleSolid


        '                                          System Parameters
        '--------------------------------------------------------------------------------
        ReDim asParamDescription(2)                   ' Redimension arrays
        ' These arrays are parallel: index i in each describes parameter i, so all must share the
        ' upper bound 2 for three parameters.
        ReDim aenuTypes(2)
        ReDim aDefaultVal(2)                          ' to the number of parameters
        ReDim aMinVal(2)
        ReDim aMaxVal(2)
        ReDim aStepVal(2)
        ReDim abShowInFilterList(2)
        ReDim aDisplayMin(2)
        ReDim aDisplayMax(2)

        ' Parameter order must match RunSignals, which reads index 0 as the minimum adaptive
        ' period, 1 as the maximum and 2 as the level.
        asParamDescription(0) = "Min Periods"         ' Short Periods (Used to Construct Adaptive CCI)
        aenuTypes(0) = enuParamType.enuParamTypeInteger
        aDefaultVal(0) = 6                          'NOTE THAT DEFAULT VALUE IS FOR LOW VOLATILITY MARKET
        aMinVal(0) = 2
        aMaxVal(0) = 22
        aStepVal(0) = 4
        abShowInFilterList(0) = False
        aDisplayMin(0) = 1
        aDisplayMax(0) = 100

        asParamDescription(1) = "Max Periods"         ' Long Periods (Used to Construct Adaptive CCI)
        aenuTypes(1) = enuParamType.enuParamTypeInteger
        aDefaultVal(1) = 50
        aMinVal(1) = 6
        aMaxVal(1) = 100
        aStepVal(1) = 8
        abShowInFilterList(1) = False
        aDisplayMin(1) = 2
        aDisplayMax(1) = 100

        ' One value sets both levels: Level 100 gives -100 and +100.
        asParamDescription(2) = "Level"               ' CCI Level
        aenuTypes(2) = enuParamType.enuParamTypeFloat
        aDefaultVal(2) = 100
        aMinVal(2) = 0
        aMaxVal(2) = 400
        aStepVal(2) = 10
        abShowInFilterList(2) = False
        aDisplayMin(2) = 0
        aDisplayMax(2) = 300

        MyBase.InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        MyBase.InitializeDescription("Focused Commodity Channel Index System", "FCCI", sDescription)
        ' The component count 2 must match the bounds of aColors and aStyles.
        MyBase.InitializeDisplaySettings(2, Nothing, aColors, aStyles)
        ' The count comes from the array length, so a new parameter needs every array above
        ' redimensioned together.
        MyBase.InitializeParameters(asParamDescription.Length, asParamDescription, aenuTypes, aDefaultVal)
        MyBase.InitializeParameterDisplaySettings(aDisplayMin, aDisplayMax)
        MyBase.InitializeOptimization(aMinVal, aMaxVal, aStepVal, abShowInFilterList)

    End Sub


    '* Description: Text describing the way in which the advisor trades.
    Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "a Focused CCI Signal"
        End Get
    End Property


    '* Description: Calculates the minimum number of data points required
    '*              before indicators can be calculated.
    Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        ' Twice Max Periods plus one bar; for Max Periods 50 this is 101 records.
        Return CInt(afMaxParm(1)) * 2 + 1

    End Function


    '* Description: Returns False if the parameters will be incompatible
    '*              with the system because no trades can be generated.
    Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Checks use CInt, the same rounding RunSignals applies, so 0.4 rounds to 0 and is
        ' rejected.
        If CInt(mafParamValue(0)) < 1 Then
            sErrorDescription = "Min Periods cannot be less than one (1)."
            Return False
        End If

        If CInt(mafParamValue(1)) < 2 Then
            sErrorDescription = "Max Periods cannot be less than two (2)."
            Return False
        End If

        ' Min must be strictly below Max: 50 and 50 is rejected.
        If CInt(mafParamValue(0)) >= CInt(mafParamValue(1)) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
            Return False
        End If

        Return True
    End Function


    '* Description: Generates buy/sell signals
    Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        ' No plot object is passed; bPlot False keeps RunSignals from touching it.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub


    '* Description: Plots up to 2 indicators
    Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' The plot pass always covers the whole series, records 0 to NumRec - 1.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub


    '* Description: Run Filter.  
    '*              It uses the parameter values from "mafParamvalue"
    Private Overloads Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)

        Dim oIndicatorLib As New CACT2IndicatorLib    ' Use of the Standard Indicator Library
        Dim afCCI() As Single                         ' Adaptive CCI
        Dim lNumRec As Integer                      ' Number of records to create for indicator(s)
        Dim lAdaptivePeriodMin As Integer           ' Minimum number of periods over which indicator is calculated
        Dim lAdaptivePeriodMax As Integer           ' Maximum number of periods over which indicator is calculated
        Dim fLevel As Single, fLeveltoSell As Single, fLeveltoBuy As Single
        Dim aLevel(3) As Single                     ' Array with the levels that will appear in the plot
        Dim aLabel(3) As String                     ' Array with the labels corresponding to the levels that will appear in the plot
        Dim lLeadBars As Integer                    ' Number of records before the signal returns 1

        lAdaptivePeriodMin = CInt(mafParamValue(0))             ' Assign controls parameters
        lAdaptivePeriodMax = CInt(mafParamValue(1))
        lNumRec = lEndRec - lStartRec + 1

        ' Stops on an empty or reversed range and on a negative start; nothing is added to
        ' oSignals.
        If lNumRec <= 0 Or lStartRec < 0 Then Exit Sub

        fLevel = mafParamValue(2)
        ' Level 100 yields fLeveltoBuy -100 and fLeveltoSell 100; Level 0 puts both on the zero
        ' line.
        fLeveltoBuy = -fLevel
        fLeveltoSell = fLevel

        ' Calculate Indicators ------------------------------------------------------------

        If Not oIndicatorLib.indFocusedCCI(lStartRec, lNumRec, lAdaptivePeriodMin, lAdaptivePeriodMax, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), afCCI) Then Exit Sub
        oIndicatorLib = Nothing


        ' Generate Signals ----------------------------------------------------------------

        lLeadBars = GenerateSignalsCCI(fLeveltoSell, fLeveltoBuy, afCCI, oSignals, lStartRec, lEndRec)


        ' Plot Indicators  ----------------------------------------------------------------

        If bPlot Then
            ' Assign Levels to the plot with the corresponding labels

            aLevel(0) = fLeveltoBuy
            aLevel(1) = fLeveltoSell
            ' Labels are whole numbers; Math.Round rounds halves to even, so Level 12.5 is
            ' labelled -12 and 12.
            aLabel(0) = System.Math.Round(fLeveltoBuy).ToString()
            aLabel(1) = System.Math.Round(fLeveltoSell).ToString()
            aLevel(2) = 0
            aLabel(2) = CStr(0)

            ' Plot Levels
            ' Since we are plotting a CCI type of indicator with both positive and negative values
            oPlot.PlotFullScaleCustom(3, aLevel, aLabel, afCCI, afCCI, True, oPlot.Palette(enuPCDPalette.enuPalScale))

            ' Plot the CCI Part
            oPlot.PlotFullIndicator(lStartRec + lLeadBars, lEndRec, afCCI, manLineColor(0), manLineStyle(0), manLineWidth(0), afCCI, afCCI)
            ' Plot signals
            oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afCCI, afCCI)

        End If

    End Sub


    '* Description: This is a suggested code to generate signals
    Private Shared Function GenerateSignalsCCI(ByVal fLevel1 As Single, ByVal flevel2 As Single, ByRef afData() As Single, ByVal oSignals As CSignalsBase, ByVal lStartRec As Integer, ByVal lEndRec As Integer) As Integer

        ' Returns the absolute index of the first record from lStartRec with a real value, or 0
        ' when none is found; RunSignals adds lStartRec to it as the first plotted record.
        Dim lLeadBars As Integer
        Dim lRecordNum As Integer

        ' Dealing with null values at the beginning of the data file

        lLeadBars = 0

        ' Skipping records until an actual value is found in the array

        For lRecordNum = lStartRec To lEndRec
            ' Single.MinValue marks records with no indicator value. If every record has it, the
            ' loop leaves lRecordNum at lEndRec + 1 and no signal is generated.
            If afData(lRecordNum) <> Single.MinValue Then Exit For
        Next lRecordNum

        ' Setting leadbar to the value at which the looping stopped. It must be less than lEndRec

        If lRecordNum <= lEndRec Then
            ' Comparisons start one past the first real value, so the previous record read at
            ' lRecordNum - 1 always holds a value.
            lLeadBars = lRecordNum
            lRecordNum = lRecordNum + 1
        End If

        ' Generate signals based on 2 levels

        While lRecordNum <= lEndRec

            ' A sell is added when the series falls from at or above fLevel1 to below it. As
            ' called, fLevel1 is +Level, so with Level 100 a move from 105 to 95 sells at 100.
            If (afData(lRecordNum - 1) >= fLevel1) AndAlso (afData(lRecordNum) < fLevel1) Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRecordNum, fLevel1, enuPCDChartZone.enuChartZoneSystemPlot)
            ElseIf (afData(lRecordNum - 1) <= flevel2) AndAlso (afData(lRecordNum) > flevel2) Then
                ' A buy is added when the series rises from at or below flevel2 to above it. The
                ' signal is placed at the level, not at the indicator value, and ElseIf allows at
                ' most one signal per record.
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRecordNum, flevel2, enuPCDChartZone.enuChartZoneSystemPlot)
            End If

            lRecordNum = lRecordNum + 1
        End While

        Return lLeadBars

    End Function

End Class
