' Computes a two-line oscillator from the close. The first line is a recursive filter of the
' two-bar price change; the second amplifies that filter and subtracts a weighted sum of its own
' recent values. Period, Predict and Bandwidth set the filter coefficients and the look-back, and
' ValidParameters enforces their lower limits. CalcIndicatorValue serves Plot, which draws both
' lines, and GetEntryFilterData, which returns them as separate long and short arrays. Option
' Strict Off lets the Double results of Math.Cos and Math.Sqrt be stored in Single variables
' without explicit conversion.
Option Strict Off
Option Explicit On

Imports EldeLin

Public Class CRhinoSynapse
    Inherits [CIndicatorBase]
    '*******************************************************************************
    Public Sub New()
        Dim sName As String = "Rhino Synapse"

        Dim sIndArray(1) As String
        Dim anIndColor(1) As Color
        Dim aeIndLineStyle(1) As enuLineStyle
	    Dim asmLineWidth(1) As Short

        sIndArray(0) = "Synapse"
        sIndArray(1) = "Filter"
        anIndColor(0) = Color.Blue
        anIndColor(1) = Color.Red
        aeIndLineStyle(0) = enuLineStyle.enuLineStyleSolid
        aeIndLineStyle(1) = enuLineStyle.enuLineStyleSolid
        asmLineWidth(0) = 1
        asmLineWidth(1) = 1

        ' The parameter arrays are parallel: 0 is Period, 1 is Predict and 2 is Bandwidth.
        ' abFixedParm stays all False, because Boolean arrays start False.
        Dim sParmArray(2) As String
        Dim aeParmType(2) As enuParamType
        Dim afParmDefault(2) As Single
        Dim afParmMin(2) As Single
        Dim afParmMax(2) As Single
        Dim afParmOptMin(2) As Single
        Dim afParmOptMax(2) As Single
        Dim afParmNumOptSteps(2) As Single
        sParmArray(0) = "Period"
        sParmArray(1) = "Predict"
        sParmArray(2) = "Bandwidth"
        aeParmType(0) = enuParamType.enuParamTypePeriod
        aeParmType(1) = enuParamType.enuParamTypePeriod
        aeParmType(2) = enuParamType.enuParamTypeFloat
        afParmDefault(0) = 20
        afParmDefault(1) = 10
        afParmDefault(2) = 0.25
        afParmMin(0) = 2
        afParmMin(1) = 2
        afParmMin(2) = 0.1
        afParmMax(0) = 100
        afParmMax(1) = 100
        afParmMax(2) = 1
        afParmOptMin(0) = 2
        afParmOptMin(1) = 2
        afParmOptMin(2) = 0.1
        afParmOptMax(0) = 100
        afParmOptMax(1) = 100
        afParmOptMax(2) = 1
        afParmNumOptSteps(0) = 5
        afParmNumOptSteps(1) = 5
        afParmNumOptSteps(2) = 0.1
        Dim abFixedParm(2) As Boolean

        SeparateArrays = True

        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call InitializeDescription("Rhino Synapse", "RhinoSynapse", sName)
        Call InitializeDisplaySettings(sIndArray.Length, sIndArray, anIndColor, aeIndLineStyle, asmLineWidth)
        Call InitializeParameters(sParmArray.Length, sParmArray, aeParmType, afParmDefault)
        Call InitializeParameterDisplaySettings(afParmMin, afParmMax, abFixedParm)
        Call InitializeOptimization(afParmOptMin, afParmOptMax, afParmNumOptSteps, abFixedParm)
    End Sub

    '*******************************************************************************
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Period and Predict must be at least 1 and Bandwidth must be above 0. CalcIndicatorValue
        ' divides by Period and by 3 × Predict.
        If ParameterValue(0) < 1 Then
            sErrorDescription = "Period must be a positive number"
            Return False
        End If
        If ParameterValue(1) < 1 Then
            sErrorDescription = "Predict must be a positive number"
            Return False
        End If
        If ParameterValue(2) <= 0 Then
            sErrorDescription = "Bandwidth must be a positive number"
            Return False
        End If
        Return True

    End Function

    '*******************************************************************************
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotExBase, oSignals As CVoteLineBase)
        Dim afDummy1() As Single = Nothing
        Dim afDummy2() As Single = Nothing

        'This indicator does not permit signals to be generated
        Call CalcIndicatorValue(oDP, oIndicators, True, oPlot, afDummy1, afDummy2)
    End Sub

    '*******************************************************************************
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
                                oIndicators As CIndicatorLibBase, _
                                ByRef afLongIndicator() As Single, _
                                ByRef afShortIndicator() As Single, _
                                ByRef bSeperateArrays As Boolean) As Boolean

        If CalcIndicatorValue(oDP, oIndicators, False, Nothing, afLongIndicator, afShortIndicator) = False Then Return False
        bSeperateArrays = True
        Return True
    End Function

    '*******************************************************************************
    Public Function CalcIndicatorValue(ByVal oDP As CNSDPBase, _
                                oIndicators As CIndicatorLibBase, bPlot As Boolean, oPlot As CSystemPlotExBase, _
                                ByRef afLongIndicator() As Single, _
                                ByRef afShortIndicator() As Single) As Boolean

        Dim n, i, nLastRec As Integer
        Dim afPrice() As Single
        Dim afValue1() As Single
        Dim afValue2() As Single
        Dim afValue3() As Single
        Dim afValue4() As Single

        Dim lagger As Integer
        Dim Alphaz, Betaz, Gammaz, weight As Single
        Dim wvalue2 As Single

        ' With the defaults (Period 20, Predict 10, Bandwidth 0.25): lagger is 30, Alphaz =
        ' cos(2π/20) ≈ 0.951, Betaz = cos(0.25·2π/20) ≈ 0.9969, Gammaz ≈ 0.924 and weight = 33/2 =
        ' 16.5.
        lagger = CInt(ParameterValue(1)) * 3
        Alphaz = Math.Cos(2 * Math.PI / CInt(ParameterValue(0)))
        Betaz = Math.Cos(ParameterValue(2) * 2 * Math.PI / CInt(ParameterValue(0)))
        ' For Betaz of 0 or more, the form with no division by Betaz (it gives 0 at Betaz 0, for
        ' example Period 2 with Bandwidth 0.5).
        If Betaz >= 0 Then
            Gammaz = Betaz / (1.0 + Math.Sqrt(1.0 - Betaz * Betaz))
        Else
            ' This branch is reached only for a negative Betaz, which needs Bandwidth / Period
            ' above 0.25, for example Period 3 with Bandwidth 1.
            Gammaz = 1.0 / Betaz - Math.Sqrt(1.0 / (Betaz * Betaz) - 1.0)
        End If
        weight = (3 + lagger) / 2.0
        nLastRec = oDP.NumRec
        afPrice = oDP.ArrClose

        ReDim afValue1(nLastRec - 1)
        ReDim afValue2(nLastRec - 1)
        ReDim afValue3(nLastRec - 1)
        ReDim afValue4(nLastRec - 1)

        ' The start is at least bar 2, so n - 2 is always valid. Bars up to lagger stay 0, so with
        ' the defaults the loop begins at bar 20 but the first nonzero value is at bar 31.
        For n = Math.Max(2, ParameterValue(0)) To nLastRec - 1
            If n > lagger Then
                ' A two-pole recursion on the two-bar price change that feeds back the previous
                ' two filter outputs.
                afValue1(n) = 0.5 * (1.0 - Gammaz) * (afPrice(n) - afPrice(n - 2)) + Alphaz * (1 + Gammaz) * afValue1(n - 1) - Gammaz * afValue1(n - 2)
                wvalue2 = 0.0
                ' The weights rise from 1/lagger on the oldest of the last lagger outputs to 1 on
                ' the previous bar. With lagger 30 they run from 1/30 up to 30/30.
                For i = 0 To lagger - 1
                    If n - lagger + i >= 0 Then wvalue2 += (i + 1) / lagger * afValue2(n - lagger + i)
                Next i
                ' The line is its own input: each new value depends on the previous lagger values
                ' of afValue2.
                afValue2(n) = weight * afValue1(n) - wvalue2
            End If
        Next n


        'Filtering
        afLongIndicator = afValue2
        ' The outputs are the working arrays themselves, not copies. Long is the second line and
        ' short is the filter line, and whatever arrays the caller passed are replaced.
        afShortIndicator = afValue1
        For n = 0 To nLastRec - 1
            ' Per-bar lower and upper envelopes of the two lines. They are passed only to the plot
            ' calls.
            afValue3(n) = System.Math.Min(afLongIndicator(n), afShortIndicator(n))
            afValue4(n) = System.Math.Max(afLongIndicator(n), afShortIndicator(n))
        Next n

        If bPlot Then
            Call oPlot.PlotFullIndicator(0, nLastRec - 1, afLongIndicator, manLineColor(0), manLineStyle(0), manLineWidth(0), afValue3, afValue4)
            Call oPlot.PlotFullIndicator(0, nLastRec - 1, afShortIndicator, manLineColor(1), manLineStyle(1), manLineWidth(1), afValue3, afValue4)
            Call oPlot.PlotFullScaleAuto(afValue3, afValue4)
       End If
        Return True
    End Function

End Class
