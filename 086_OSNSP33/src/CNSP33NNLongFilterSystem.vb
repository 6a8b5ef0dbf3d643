' Generates long signals from a volatility filter and takes no user parameters. The constructor
' registers the system as an oscillator under ID 220, with one blue display line and empty
' parameter and optimisation arrays. CreateSignals computes two volatility-to-price ratio series,
' over 10 and 100 bars, starting at record 0. It then adds a long signal at each record past the
' warmup where the 10-bar ratio is below 1.25 times the 100-bar ratio.
#Region " Imports "

Imports System.Math
Imports System.Drawing

Imports EldeLin
Imports EldeLin.CConversionLib

#End Region

Public Class CNSP33NNLongFilterSystem
    Inherits CSystemBase

#Region " Parameter Array Indexes "

#End Region

#Region " Private Member Variables "


#End Region

#Region " Construction "

    ''' <summary>
    ''' Every parameter array is empty and InitializeParameters gets a count of 0, so there is
    ''' nothing to validate or optimise. The display count of 1 matches the single entry in each
    ''' line-style array.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        Dim sPropietary As String = "Contoso Proprietary"

        Dim asDisplayName() As String = {"Indicator"}
        Dim acolLineColors() As Color = {Color.Blue}
        Dim aenuLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim anLineWidth() As Int16 = {3}

        Dim asParamName() As String = {}
        Dim aenuParamType() As enuParamType = {}
        Dim afParamValue() As Single = {}
        Dim afParamDisplayIncrement() As Single = {}
        Dim afParamDisplayMinValue() As Single = {}
        Dim afParamIncrement() As Single = {}
        Dim afParamMinValue() As Single = {}
        Dim afParamMaxValue() As Single = {}
        Dim abParamActive() As Boolean = {}
        Dim abParamShow() As Boolean = {}

        MakeProperietary()

        InitializeSystem(enuSystemClass.enuSystemClassOscillator)

        ' The 220 here matches the LibraryID reported by CSystemsLib.
        InitializeDescription(220, _
          "NSP33 NN Daily Long", _
          "NSP33NN-DL", _
          sPropietary)

        InitializeDisplaySettings(1, _
                                  asDisplayName, _
                                  acolLineColors, _
                                  aenuLineStyle, _
                                  anLineWidth)

        InitializeParameters(0, _
                             asParamName, _
                             aenuParamType, _
                             afParamValue)

        InitializeParameterDisplaySettings(afParamDisplayIncrement, _
                             afParamDisplayMinValue, _
                             abParamShow)

        InitializeOptimization(afParamIncrement, _
                               afParamMinValue, _
                               afParamMaxValue, _
                               abParamActive)


    End Sub

#End Region

#Region " Implementation "

    ''' <summary>
    ''' With no parameters to check, this always returns True and never writes sErrorDescription.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ValidParameters = True

    End Function

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
      ByVal oSignals As CSignalsBase, _
      ByVal oIndicators As CIndicatorLibBase, _
      ByVal oPlot As CSystemPlotBase)


    End Sub

    ''' <summary>
    ''' This ignores afMaxParam and returns a fixed 105. CreateSignals adds it to nStartRec, so no
    ''' signal can fall in the first 105 records of the requested range.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        Return 105

    End Function

    ''' <summary>
    ''' This function creates signals for the volatility filter system during the specified time period 
    ''' of record indexes (from startRec to endRec).
    ''' A long signal is added for each record where the filter condition holds.
    ''' </summary>
    ''' <param name="nStartRec">Start record index</param>
    ''' <param name="nEndRec">End record index</param>
    ''' <param name="oDP">Data points</param>
    ''' <param name="oSignals">Array of type of signal arrays</param>
    ''' <param name="oIndicators">Indicator functions</param>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, _
                                       ByVal nEndRec As Integer, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oSignals As CSignalsBase, _
                                       ByVal oIndicators As CIndicatorLibBase)

        ' Get price arrays.
        Dim afHigh() As Single = oDP.ArrHigh()
        Dim afLow() As Single = oDP.ArrLow()
        Dim afClose() As Single = oDP.ArrClose()

        ' Both ratio arrays hold indices 0 to nEndRec. The indicator calls start at record 0 and
        ' take nEndRec + 1, the array length, as their second bound.
        Dim afVolPrice10() As Single = New Single(nEndRec) {}
        Dim afVolPrice100() As Single = New Single(nEndRec) {}

        ' Calculate warmup period.
        Dim nWarmupPeriod As Integer = WarmupPeriod(mafParamValue)
        Dim nRec As Integer

        ' If asked for invalid range --> return.
        If nEndRec < nStartRec Then
            Return
        End If

        ' Compile volatility price ratios for the 10 and 100 day periods.
        If Not oIndicators.indVolatilityPriceRatio(0, _
                                                       nEndRec + 1, _
                                                       afHigh, _
                                                       afLow, _
                                                       afClose, _
                                                       10, _
                                                       5, _
                                                       afVolPrice10) Then
            Return
        End If
        If Not oIndicators.indVolatilityPriceRatio(0, _
                                                       nEndRec + 1, _
                                                       afHigh, _
                                                       afLow, _
                                                       afClose, _
                                                       100, _
                                                       5, _
                                                       afVolPrice100) Then
            Return
        End If

        ' Loop through all records from start record (with warmup) to end record.
        For nRec = nStartRec + nWarmupPeriod To nEndRec

            ' Signal:
            ' (1) Volatility/Price index between 10 and 100 days < 1.25.
            If (afVolPrice10(nRec) < 1.25 * afVolPrice100(nRec)) Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, nRec)
            End If

        Next nRec

    End Sub

#End Region


End Class
