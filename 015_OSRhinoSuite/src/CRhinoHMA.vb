' Computes a Hull moving average of closing prices and colours bars by its direction.
' CalcIndicatorValue does all the work: Plot calls it with drawing on, and GetEntryFilterData
' calls it without a plot and returns the smoothed values as both filters. The one Period
' parameter sets all three weighted-average lengths.
Imports EldeLin


Public Class CRhinoHMA
    Inherits CIndicatorBase

    Public Sub New()
        Dim sSummary As String = "Rhino Hull Moving Average"
        Dim asPlotTitles() As String = {"Rhino HMA Up", "Rhino HMA Down"}
        Dim asPlotColors() As Color = {Color.Blue, Color.Red}
        Dim anPlotStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anPlotWidths() As Int16 = {1, 1}
        Dim asParamNames() As String = {"Period"}
        Dim anParamTypes() As enuParamType = {enuParamType.enuParamTypeInteger}
        Dim afParamDefaultValues() As Single = {20}
        Dim afParamMin() As Single = {3}
        Dim afParamMax() As Single = {100}
        Dim afParamIncrement() As Single = {3}
        Dim afOptMin() As Single = {100}
        Dim afOptInc() As Single = {5}
        Dim abOptimize() As Boolean = {False}
        Dim abPrecision() As Boolean = {False}

	    SeparateArrays = False
	    InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
	    InitializeDescription("Rhino HullMA", "RhinoHullMA", sSummary)
	    InitializeDisplaySettings(asPlotTitles.Length, asPlotTitles, asPlotColors, anPlotStyles, anPlotWidths)
	    InitializeParameters(asParamNames.Length, asParamNames, anParamTypes, afParamDefaultValues)
	    InitializeParameterDisplaySettings(afParamMin, afParamMax, abOptimize)
        InitializeOptimization(afParamIncrement, afOptMin, afOptInc, abOptimize)
    End Sub
	
    ''' <summary>
    ''' Only periods of one or less are refused; the display minimum of 3 is not enforced here, so a
    ''' period of 2 passes and gives half and smoothing lengths of 1.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
	    If (mafParamValue(0) <= 1) Then
		    sErrorDescription = "Period must be greater than one."
		    Return False
	    End If
	    return True
    End Function
	
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
	    Dim afDummy() As Single

        CalcIndicatorValue(oDP, oIndicators, True, oPlot, afDummy)
    End Sub
	
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
	    If (Not CalcIndicatorValue(oDP, oIndicators, False, Nothing, afLongIndicator)) Then
		    Return False
	    End If
	    ' Both outputs refer to the one array, so the long and short filters always see identical
	    ' values.
	    afShortIndicator = afLongIndicator
	    bSeperateArrays = False
	    Return True
    End Function
	
    Friend Function CalcIndicatorValue(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bPlot As Boolean, ByVal oPlot As CSystemPlotExBase, ByRef afIndicator() As Single, Optional ByRef anBarColor() As Integer = Nothing) As Boolean
	    Dim i As Integer
	    Dim lLastRec As Integer = oDP.NumRec - 1
	    Dim lPeriod As Integer = ParameterValue(0)
        Dim afClose() As Single = oDP.ArrClose
	    Dim afWMA() As Single = New Single(lLastRec) {}
	    Dim afHalfWMA() As Single = New Single(lLastRec) {}
        Dim afEMA() As Single = New Single(lLastRec) {}
        Dim afHMA() As Single = New Single(lLastRec) {}
        anBarColor = New Integer(lLastRec) {}
        ReDim afIndicator(lLastRec)
	    If (Not oIndicators.indWeightedMovAvg(0, oDP.NumRec, afClose, lPeriod, afWMA)) Then
            Return False
        End If
	    ' CInt rounds halves to even, so a period of 5 gives a half length of 2 while 7 gives 4.
	    If (Not oIndicators.indWeightedMovAvg(0, oDP.NumRec, afClose, CInt(lPeriod / 2), afHalfWMA)) Then
		    Return False
	    End If
	    ' Raw Hull values start at index period - 1, the first full long average; earlier entries
	    ' stay zero.
	    For i = (lPeriod - 1) To lLastRec
		    afHMA(i) = 2 * afHalfWMA(i) - afWMA(i)
	    Next i
	    ' The smoothing period is CInt(Sqrt(period)), so 20 gives CInt(4.47) = 4; its first full
	    ' value, the first one plotted, is at (period - 1) + (4 - 1) = 22.
	    If (Not oIndicators.indWeightedMovAvg(0, oDP.NumRec, afHMA, CInt(Math.Sqrt(lPeriod)), afIndicator)) Then
		    Return False
        End If
	    Dim lUpCnt As Integer
	    Dim lDnCnt As Integer
	    ' Colouring starts at index period, so every earlier bar keeps colour 0. Each bar first
	    ' inherits the previous bar's colour, so a colour holds until the opposite condition
	    ' fires.
	    For i = lPeriod To lLastRec
		    anBarColor(i) = anBarColor(i - 1)
		    ' The counters track runs of non-rising and non-falling closes, and an unchanged close
		    ' extends both runs. Example: closes 10, 11, 11 give an up count of 2 on the third
		    ' bar.
		    If (afClose(i) <= afClose(i - 1)) Then
			    lDnCnt += 1
		    Else
			    lDnCnt = 0
		    End If
		    If (afClose(i) >= afClose(i - 1)) Then
			    lUpCnt += 1
		    Else
			    lUpCnt = 0
		    End If
		    ' Direction comes from the raw Hull line, not the smoothed afIndicator. A rising line
		    ' needs two non-falling closes to switch to manLineColor(0); a flat or falling line
		    ' needs two non-rising closes to switch to manLineColor(1).
		    If (afHMA(i) > afHMA(i - 1)) Then
			    If (lUpCnt >= 2) Then
				    anBarColor(i) = manLineColor(0)
			    End If
		    ElseIf (lDnCnt >= 2) Then
			    anBarColor(i) = manLineColor(1)
		    End If
	    Next i
	    If (bPlot) Then
		    oPlot.PlotPriceIndicatorWithColors(lPeriod + CInt(Math.Sqrt(lPeriod)) - 2, lLastRec, afIndicator, anBarColor, manLineStyle(0), manLineWidth(0))
	    End If
	    Return True
    End Function
	
End Class
