' Uses the Rhino Bands indicator as an exit. On each CalculateExit, a new CRhinoBands receives
' this stop's Slow and Fast periods. Its GetEntryFilterData short array is then scanned from the
' entry bar to the current exit bar for the first qualifying value. No display lines are declared
' and Plot draws nothing, so the stop acts only through tExitInfo.
Option Explicit On

Imports EldeLin
''' <summary>
''' Exit stop that ends a long on the first bar where the Rhino Bands trigger stands above the upper
''' band (short array above 0), and a short where it stands below the lower band (below 0).
''' </summary>
Public Class CStopRhinoBands
    Inherits [CStopBase]

    '*******************************************************************************
    Public Sub New()
        Dim sDescription As String = "Signals an exit for Rhino Bands stop"

        ' An upper bound of -1 creates empty arrays, so the stop registers zero display lines.
        Dim sIndArray(-1) As String
        Dim anIndColor(-1) As Color
        Dim aeIndLineStyle(-1) As enuLineStyle
        Dim asmLineWidth(-1) As Short

        ' Parallel arrays for two parameters, 0 Slow Period and 1 Fast Period, with the same
        ' defaults and ranges as the first two parameters of the Rhino Bands system.
        Dim sParmArray(1) As String
        Dim aeParmType(1) As enuParamType
        Dim afParmDefault(1) As Single
        Dim afParmMin(1) As Single
        Dim afParmMax(1) As Single
        Dim afParmOptMin(1) As Single
        Dim afParmOptMax(1) As Single
        Dim afParmNumOptSteps(1) As Single

        sParmArray(0) = "Slow Period"
        sParmArray(1) = "Fast Period"
        aeParmType(0) = enuParamType.enuParamTypePeriod
        aeParmType(1) = enuParamType.enuParamTypePeriod
        afParmDefault(0) = 20
        afParmDefault(1) = 10
        afParmMin(0) = 3
        afParmMin(1) = 2
        afParmMax(0) = 200
        afParmMax(1) = 100
        afParmOptMin(0) = 3
        afParmOptMin(1) = 2
        afParmOptMax(0) = 200
        afParmOptMax(1) = 100
        afParmNumOptSteps(0) = 5
        afParmNumOptSteps(1) = 5

        Dim abFixedParm(1) As Boolean
        Dim abFixedParmDisplay(1) As Boolean

        Call InitializeStop(False, True, enuPriceUnit.enuPriceUnitPercent, False, False, False, INSStops.enuEntryCalcOptions.enuHighLow, False)
        Call InitializeDescription("RhinoBands Stop", "RhinoBands Stop", sDescription, "RhinoBands")
        Call InitializeDisplaySettings(sIndArray.Length, sIndArray, anIndColor, aeIndLineStyle, asmLineWidth)
        Call InitializeParameters(sParmArray.Length, sParmArray, aeParmType, afParmDefault)
        Call InitializeParameterDisplaySettings(afParmMin, afParmMax, abFixedParmDisplay)
        Call InitializeOptimization(afParmOptMin, afParmOptMax, afParmNumOptSteps, abFixedParm)
    End Sub


    '*******************************************************************************
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, _
                            ByVal oIndicators As CIndicatorLibBase, _
                            ByVal lEntryRec As Integer, ByVal fEntryPrice As Single, _
                            ByVal bCloseThruStop As Boolean, _
                            ByVal anLongAdvisor() As Short, _
                            ByVal anShortAdvisor() As Short, _
                            ByRef tExitInfo As INSStops.TypeExitInfo)


        Dim Indicator As CRhinoBands
        Dim afLongIndicator() As Single = Nothing
        Dim afShortIndicator() As Single = Nothing
        Dim bReverseLong As Boolean
        Dim n As Integer

        ' A fresh instance is made on every call, so no indicator state carries over between
        ' trades.
        Indicator = New CRhinoBands()

        ' An entry at record 0 never receives an exit from this stop.
        If lEntryRec > 0 Then

            ' Only the two periods are copied; any other parameter of the new indicator keeps its
            ' constructor value.
            Indicator.ParameterValue(0) = ParameterValue(0) 'Set Stop Parameter value to Indicators
            Indicator.ParameterValue(1) = ParameterValue(1)

            ' If the indicator fails, bActive is not set and the exit bar is left untouched.
            If Not (Indicator.GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bReverseLong)) Then Return

            tExitInfo.bActive = True 'Use this array of values for a filter

            If bLong Then
                ' The scan is inclusive from the entry bar to the exit bar already set, so the
                ' entry bar itself can trigger. For example, with entry 100, nExitBar 130 and the
                ' first hit at 112, the exit moves to 112; with no hit it stays at 130.
                For n = lEntryRec To tExitInfo.nExitBar
                    ' Long trades exit on the first positive value (trigger above the upper band);
                    ' short trades on the first negative one (below the lower band).
                    If afShortIndicator(n) > 0 Then
                        tExitInfo.nExitBar = n
                        tExitInfo.nSigExit = enuStops.enuStopUserDefined
                        Exit Sub
                    End If
                Next n
            Else
                For n = lEntryRec To tExitInfo.nExitBar
                    If afShortIndicator(n) < 0 Then
                        tExitInfo.nExitBar = n
                        tExitInfo.nSigExit = enuStops.enuStopUserDefined
                        Exit Sub
                    End If
                Next n
            End If
        End If
    End Sub

    '*******************************************************************************
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, oSignals As CSignalsBase, _
                                oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, _
                                anLongAdvisor() As Short, anShortAdvisor() As Short)
    End Sub

    Public Overrides ReadOnly Property Summary As String
        Get
            ' The same label used as the stop's name in the constructor.
            Return "RhinoBands Stop"
        End Get
    End Property

End Class
