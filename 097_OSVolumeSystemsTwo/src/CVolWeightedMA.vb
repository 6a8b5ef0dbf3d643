Imports System.Drawing

''' <summary>
''' Moving average of closing prices, with each bar weighted by its volume.
''' </summary>
Public Class CVolWeightedMA
    Inherits EldeLin.CIndicatorBase

    Public Sub New()

        'DECLARE SETTINGS ARRAYS
        Dim abOptimizeParam(), bCheckedParameterList() As Boolean
        Dim afMaxParamValue(), afMinParamValue(), afStepParamValue(), afMaxOptValue(), afMinOptValue(), afDefaultParamValue() As Single
        Dim sDefaultLineColor() As Color
        Dim eDefaultLineStyle() As EldeLin.enuLineStyle
        Dim nDefaultLineWidth() As Short
        Dim eParamTypes() As EldeLin.enuParamType
        Dim asPlotNames(), asParamNames() As String

        Dim sName As String = "Volume Weighted Moving Average"
        asPlotNames = New String() {"VWMA"}
        sDefaultLineColor = New Color() {Color.Blue}
        eDefaultLineStyle = New EldeLin.enuLineStyle() {EldeLin.enuLineStyle.enuLineStyleSolid}
        nDefaultLineWidth = New Short() {1}

        asParamNames = New String() {"Periods"}
        eParamTypes = New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeInteger}
        afDefaultParamValue = New Single() {14}
        afMinParamValue = New Single() {2}
        afMaxParamValue = New Single() {100}
        afMinOptValue = New Single() {2}
        afMaxOptValue = New Single() {100}
        afStepParamValue = New Single() {1}
        abOptimizeParam = New Boolean() {False}

        bCheckedParameterList = New Boolean() {False}


        InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypePriceBased)
        InitializeDescription("Volume Weighted Moving Average", "VWMA", sName)
        ' The count 1 must match the length of the plot arrays above.
        InitializeDisplaySettings(1, asPlotNames, sDefaultLineColor, eDefaultLineStyle, nDefaultLineWidth)
        ' The count 1 must match the length of the parameter arrays above.
        InitializeParameters(1, asParamNames, eParamTypes, afDefaultParamValue)
        InitializeParameterDisplaySettings(afMinParamValue, afMaxParamValue, bCheckedParameterList)
        InitializeOptimization(afMinOptValue, afMaxOptValue, afStepParamValue, abOptimizeParam)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        'SET THE NUMBER OF RECORDS IN THE DATABASE THAT ARE NEEDED TO CALC THIS INDICATOR
        'THIS WILL TELL THE DESIGN TOOL HOW MUCH OF THE DATABASE TO SKIP BEFORE STARTING TO TEST THE SYSTEM
        Return MyBase.WarmupPeriod(afMaxParam)
    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        'RIGHT NOW, ALL PARAMETER VALUES ARE VALID, SO DON'T TEST FOR ANY SYSTEMS THAT DON'T MAKE SENSE
        Return MyBase.ValidParameters(sErrorDescription)
    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        'INITIALIZE VARIABLES NEEDED TO PLOT INDICATOR
        Dim afVWMA(oDP.NumRec - 1) As Single

        'GET DATA
        If Not indVWMA(0, oDP.NumRec, oDP.ArrClose, oDP.ArrVolume, ParameterValue(0), afVWMA) Then
            ' indVWMA fails when Periods exceeds the number of records, so short series show no
            ' line.
            Exit Sub
        End If

        'PLOT INDICATOR
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afVWMA, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        'RESIZE ARRAY
        ReDim afLongIndicator(oDP.NumRec - 1)

        'GET DATA
        If Not indVWMA(0, oDP.NumRec, oDP.ArrClose, oDP.ArrVolume, ParameterValue(0), afLongIndicator) Then
            Return False
        End If

        'SET PARAMETERS
        'NOTE: SHORT AND LONG INDICATORS HAVE THE SAME VALUES IN THIS CASE
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return True
    End Function

    ''' <summary>
    ''' Fills afVWMA for nNumRec bars from nStartRec. It returns False without writing when an input
    ''' is missing or too short, or when nPeriods is outside 1..nNumRec. Results reach the caller
    ''' through the array reference, so afVWMA must hold at least nStartRec + nNumRec entries.
    ''' </summary>
    Public Shared Function indVWMA(ByVal nStartRec As Integer, _
                                   ByVal nNumRec As Integer, _
                                   ByVal afValues() As Single, _
                                   ByVal afWeights() As Single, _
                                   ByVal nPeriods As Integer, _
                                   ByVal afVWMA() As Single) As Boolean
        Dim nCurrentIndex, nEndRec As Integer
        Dim fCumVol, fCumVolPrice As Single

        If afValues Is Nothing OrElse afValues.Length < nStartRec + nNumRec Then
            Return False
        End If

        If afWeights Is Nothing OrElse afWeights.Length < nStartRec + nNumRec Then
            Return False
        End If

        If nPeriods > nNumRec Then Return False
        If nPeriods <= 0 Then Return False

        '****CALC INDICATOR VALUE*****
        'CALC INITIAL CUMULATIVE VOL MULT PRICE (MOST EFFICIENT WAY TO CALC THIS VARIABLE)
        nEndRec = nStartRec + nPeriods - 1
        For nCurrentIndex = nStartRec To nEndRec
            fCumVolPrice = fCumVolPrice + afValues(nCurrentIndex) * afWeights(nCurrentIndex)
            fCumVol = fCumVol + afWeights(nCurrentIndex)
            ' Zero total volume yields 0 instead of the NaN or infinity that Single division would
            ' give.
            If fCumVol <> 0 Then
                afVWMA(nCurrentIndex) = fCumVolPrice / fCumVol
            Else
                afVWMA(nCurrentIndex) = 0
            End If
        Next

        'CALC INDICATOR VALUE WITH CUMULATIVE VOLUME X PRICE AS A RUNNING TOTAL THAT ADDS THE NEW VALUE AND SUBTRACTS THE TRAILING VALUE
        For nCurrentIndex = nStartRec + nPeriods To nStartRec + nNumRec - 1
            ' Add the newest bar and drop the one nPeriods back, so the sums always cover exactly
            ' nPeriods bars at constant cost per bar.
            fCumVolPrice = fCumVolPrice + afValues(nCurrentIndex) * afWeights(nCurrentIndex) - afValues(nCurrentIndex - nPeriods) * afWeights(nCurrentIndex - nPeriods)
            fCumVol = fCumVol + afWeights(nCurrentIndex) - afWeights(nCurrentIndex - nPeriods)
            If fCumVol <> 0 Then
                afVWMA(nCurrentIndex) = fCumVolPrice / fCumVol
            Else
                afVWMA(nCurrentIndex) = 0
            End If
        Next

        Return True
    End Function
End Class
