' Computes a gap fill level for every bar and either plots it as a price line or returns it as
' entry filter data. Plot and GetEntryFilterData both call indGapFillLevel with the single
' PartialPercentage parameter. That method blends the values PrevClose and DailyOpen return for
' each bar. Neither caller keeps state between calls, so the whole series is rebuilt each time.
Imports System.Drawing

Public Class CIndicatorGapFillLevel
    Inherits EldeLin.CIndicatorBase

    Public Sub New()

        Dim sName As String = "Gap Fill Level"
        Dim sDescription As String = sName

        '---these are the names for the indicators, change as necessary for the number
        'of indicators plotted by this OSGT and the names you wish to give them
        Dim asIndicatorName() As String = {sName}

        Dim aclrIndicatorColor() As Color = {Color.Blue}
        Dim aenuIndicatorStyle() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim anIndicatorWidth() As Short = {1}

        '---names for parameters: change as necessary for the number
        'of parameters for your OSGT and the names you wish to give them
        Dim asParamName() As String = {"PartialPercentage"}

        '---Types and default values for your parameters
        Dim aenuParamType() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeInteger}
        ' PartialPercentage is the weight, in percent, given to PrevClose; the rest goes to
        ' DailyOpen. It defaults to 100, and optimization may vary it from 80 to 120 in steps of
        ' 1.
        Dim afDefault() As Single = {100}

        '---Defaults are used for min and max for de-optimization
        Dim afDefaultMax() As Single = {120}

        '---Defaults are used for min and max for de-optimization
        Dim afDefaultMin() As Single = {80}

        '---Other defaults used for optimization
        Dim afMin() As Single = {80}
        Dim afMax() As Single = {120}
        Dim afStep() As Single = {1}
        Dim abIsKeyWord() As Boolean = {False}
        Dim abIsActive() As Boolean = {False}

        '****************************************************************************
        '  USERS SHOULD NOT MODIFY THE PORTION OF CODE BELOW
        '****************************************************************************

        '---Finalize the settings
        Call InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription(sName, "GAP-FL", sDescription)
        Call InitializeDisplaySettings(asIndicatorName.Length, asIndicatorName, _
                                        aclrIndicatorColor, aenuIndicatorStyle, _
                                        anIndicatorWidth)
        Call InitializeParameters(asParamName.Length, asParamName, aenuParamType, _
                                  afDefault)
        Call InitializeParameterDisplaySettings(afDefaultMin, afDefaultMax, _
                                                abIsKeyWord, CType(Nothing, Integer()), _
                                                CType(Nothing, Integer()()), _
                                                CType(Nothing, String()()))
        Call InitializeOptimization(afMin, afMax, afStep, abIsActive)

    End Sub

    ''' <summary>
    ''' No warmup of its own is declared, so the base class decides how many leading bars to skip.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        Return MyBase.WarmupPeriod(afMaxParam)

    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) _
                                              As Boolean

        Return MyBase.ValidParameters(sErrorDescription)

    End Function


    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                              ByVal oPlot As EldeLin.CSystemPlotExBase, _
                              ByVal oSignals As EldeLin.CVoteLineBase)

        Dim afGapFill() As Single = Nothing

        ' The series covers bars 0 to NumRec - 1; if the close array is too short, nothing is
        ' plotted.
        If Not indGapFillLevel(oDP, 0, oDP.NumRec, oDP.ArrOpen, oDP.ArrClose, _
            mafParamValue(0), afGapFill) Then
            Exit Sub
        End If

        ' The plotted range matches the array built above, so both must keep the same bar count.
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afGapFill, _
            manLineColor(0), manLineStyle(0), manLineWidth(0))

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                              ByRef afLongIndicator() As Single, _
                              ByRef afShortIndicator() As Single, _
                              ByRef bSeperateArrays As Boolean) As Boolean

        Dim afGapFill() As Single = Nothing
        If Not indGapFillLevel(oDP, 0, oDP.NumRec, oDP.ArrOpen, oDP.ArrClose, _
            mafParamValue(0), afGapFill) Then
            Return False
        End If

        ' Long and short filters share one array, so a change made through one is seen through the
        ' other.
        afLongIndicator = afGapFill
        afShortIndicator = afGapFill
        bSeperateArrays = False

        Return True

    End Function

    ''' <summary>
    ''' Fills afGapFillLevel from nStartRec through nStartRec + nNumRec - 1 and returns False,
    ''' leaving it unset, when afClose cannot cover that span.
    ''' </summary>
    Private Function indGapFillLevel(ByVal oDP As EldeLin.CNSDPBase, _
                             ByVal nStartRec As Integer, _
                             ByVal nNumRec As Integer, _
                             ByVal afOpen() As Single, _
                             ByVal afClose() As Single, _
                             ByVal fPartialPercentage As Single, _
                             ByRef afGapFillLevel() As Single) As Boolean

        ' afClose is only checked for length here; the values themselves come from PrevClose and
        ' DailyOpen.
        If afClose Is Nothing OrElse afClose.Length < nStartRec + nNumRec Then
            Return False
        End If

        ReDim afGapFillLevel(nStartRec + nNumRec - 1)
        ' The first bar has no earlier bar to blend with, so it is set to 0 rather than to a
        ' price.
        afGapFillLevel(nStartRec) = 0


        For i As Integer = nStartRec + 1 To nStartRec + nNumRec - 1

            ' With PrevClose 50, DailyOpen 55 and 80 percent: 80 * 50 / 100 + 20 * 55 / 100 = 40 +
            ' 11 = 51. At 120 percent the open gets a weight of -20, which pushes the level past
            ' the previous close: 60 - 11 = 49.
            afGapFillLevel(i) = fPartialPercentage * PrevClose(oDP, i) / 100 + _
                (100 - fPartialPercentage) * DailyOpen(oDP, i) / 100

        Next

        Return True

    End Function

End Class
