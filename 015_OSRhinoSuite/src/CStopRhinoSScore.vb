' Exits a trade once the Rhino Summary score turns against it. CalculateExit builds a fresh
' CRhinoSummary on each call, takes its score array through GetEntryFilterData and scans forward
' from the entry bar; the boolean Strong parameter chooses whether any opposing score is enough or
' only the strongest one. The stop draws nothing and has no plot series.
Imports EldeLin
Imports System.Drawing


Public Class CStopRhinoSScore
    Inherits CStopBase

    Public Sub New()
        Dim sSummary As String = "Signals an exit for Rhino S Score stop"
        Dim asPlotTitles() As String = {}
        Dim asPlotColors() As Color = {}
        Dim anPlotStyles() As enuLineStyle = {}
        Dim anPlotWidths() As Int16 = {}
        Dim asParamNames() As String = {"Strong"}
        Dim anParamTypes() As enuParamType = {enuParamType.enuParamTypeBoolean}
        Dim afParamDefaultValues() As Single = {0}
        Dim afParamMin() As Single = {-1}
        Dim afParamMax() As Single = {0}
        Dim afParamIncrement() As Single = {-1}
        Dim afOptMin() As Single = {0}
        Dim afOptInc() As Single = {1}
        Dim abOptimize() As Boolean = {False}
        Dim abPrecision() As Boolean = {False}

        InitializeStop(False, True, enuPriceUnit.enuPriceUnitPoints, False, False, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        InitializeDescription("RhinoSScore Stop", "RhinoSScore Stop", sSummary, "RhinoSScore")
        InitializeDisplaySettings(asPlotTitles.Length, asPlotTitles, asPlotColors, anPlotStyles, anPlotWidths)
        InitializeParameters(asParamNames.Length, asParamNames, anParamTypes, afParamDefaultValues)
        InitializeParameterDisplaySettings(afParamMin, afParamMax, abPrecision)
        InitializeOptimization(afParamIncrement, afOptMin, afOptInc, abOptimize)
    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryPrice As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
        Dim nRec As Integer
        Dim afLongIndicator() As Single
        Dim afShortIndicator() As Single
        Dim bSeperateArrays As Boolean
        Dim bStrCondition As Boolean
        Dim oSummary As CRhinoSummary

        oSummary = New CRhinoSummary
        ' Nothing is done for an entry at bar 0 or earlier, and tExitInfo stays inactive then as
        ' well as when the summary fails.
        If (Not lEntryRec > 0) Then
            Return
        End If
        If (Not oSummary.GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bSeperateArrays)) Then
            Return
        End If
        tExitInfo.bActive = True
        ' With Strong off a long exits on a score of -0.5 or -1 and a short on 0.5 or 1; with
        ' Strong on only -1 or 1 ends the trade.
        bStrCondition = (Me.ParameterValue(0) <> 0)
        If (bLong) Then
            ' The scan runs from the entry bar up to the exit bar already in tExitInfo, inclusive,
            ' so that bar must lie within the data; the first matching bar replaces it as the
            ' exit.
            For nRec = lEntryRec To tExitInfo.nExitBar

                If (afLongIndicator(nRec) < IIf(bStrCondition, -0.5, 0)) Then
                    tExitInfo.nExitBar = nRec
                    tExitInfo.nSigExit = enuStops.enuStopUserDefined
                    Exit For

                End If
            Next nRec
        Else
            For nRec = lEntryRec To tExitInfo.nExitBar
                ' Shorts read the long array too, which holds the same scores as the short one.
                If (afLongIndicator(nRec) > IIf(bStrCondition, 0.5, 0)) Then
                    tExitInfo.nExitBar = nRec
                    tExitInfo.nSigExit = enuStops.enuStopUserDefined
                    Exit For

                End If
            Next nRec
        End If
    End Sub

    Public Overloads Overrides Sub Plot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, anLongAdvisor() As Short, anShortAdvisor() As Short)
        Exit Sub
    End Sub

    Public Overrides ReadOnly Property Summary As String
        Get
            Return "RhinoSScore Stop"
        End Get
    End Property

End Class
