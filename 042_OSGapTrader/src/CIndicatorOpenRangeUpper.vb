Imports System.Drawing

''' <summary>
''' Price indicator that holds the highest high of each opening window, found from the
''' AfterSessionOpen series for After_Hour:After_Min. The value is carried forward on every bar
''' until the next window starts.
''' </summary>
Public Class CIndicatorOpenRangeUpper
    Inherits EldeLin.CIndicatorBase

    Public Sub New()

        Dim sName As String = "Open Range Upper"
        Dim sDescription As String = sName

        '---these are the names for the indicators, change as necessary for the number
        'of indicators plotted by this OSGT and the names you wish to give them
        Dim asIndicatorName() As String = {sName}

        Dim aclrIndicatorColor() As Color = {Color.Green}
        Dim aenuIndicatorStyle() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim anIndicatorWidth() As Short = {1}

        '---names for parameters: change as necessary for the number
        'of parameters for your OSGT and the names you wish to give them
        Dim asParamName() As String = {"After_Hour", "After_Min"}

        '---Types and default values for your parameters
        Dim aenuParamType() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeInteger, _
            EldeLin.enuParamType.enuParamTypeInteger}
        ' Defaults are After_Hour 1 and After_Min 0. The values pass through mafParamValue into
        ' the Integer hour and minute arguments of indOpenRangeUpper.
        Dim afDefault() As Single = {1, 0}

        '---Defaults are used for min and max for de-optimization
        Dim afDefaultMax() As Single = {12, 59}

        '---Defaults are used for min and max for de-optimization
        Dim afDefaultMin() As Single = {1, 0}

        '---Other defaults used for optimization
        Dim afMin() As Single = {1, 0}
        Dim afMax() As Single = {12, 59}
        Dim afStep() As Single = {1, 1}
        Dim abIsKeyWord() As Boolean = {False, False}
        Dim abIsActive() As Boolean = {False, False}

        '****************************************************************************
        '  USERS SHOULD NOT MODIFY THE PORTION OF CODE BELOW
        '****************************************************************************

        '---Finalize the settings
        Call InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypePriceBased)
        Call InitializeDescription(sName, "RANGE-UPPER", sDescription)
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

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer

        ' One bar of warm-up, because the loop reads bar i-1.
        Return 1

    End Function

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) _
                                              As Boolean

        Return MyBase.ValidParameters(sErrorDescription)

    End Function


    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                              ByVal oPlot As EldeLin.CSystemPlotExBase, _
                              ByVal oSignals As EldeLin.CVoteLineBase)

        Dim afOpenRangeUpper() As Single = Nothing
        ' This call does its own line drawing through oPlot, so Plot has nothing left to draw
        ' after it.
        If Not indOpenRangeUpper(oDP, 0, oDP.NumRec, oDP.ArrClose, oDP.ArrHigh, _
            mafParamValue(0), mafParamValue(1), True, oPlot, manLineColor(0), _
            manLineWidth(0), manLineStyle(0), _
            afOpenRangeUpper) Then
            Exit Sub
        End If

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                              ByRef afLongIndicator() As Single, _
                              ByRef afShortIndicator() As Single, _
                              ByRef bSeperateArrays As Boolean) As Boolean

        Dim afOpenRangeUpper() As Single = Nothing
        ' bPlot is False here, so the Nothing passed for oPlot is never touched.
        If Not indOpenRangeUpper(oDP, 0, oDP.NumRec, oDP.ArrClose, _
                                 oDP.ArrHigh, mafParamValue(0), mafParamValue(1), _
                                 False, Nothing, manLineColor(0), _
                                 manLineWidth(0), manLineStyle(0), afOpenRangeUpper) _
            Then
            Return False
        End If

        afLongIndicator = afOpenRangeUpper
        afShortIndicator = afOpenRangeUpper
        bSeperateArrays = False

        Return True

    End Function

    ''' <summary>
    ''' Shared and Friend so the range can be computed without an instance. oPlot is used only when
    ''' bPlot is True.
    ''' </summary>
    Friend Shared Function indOpenRangeUpper(ByVal oDP As EldeLin.CNSDPBase, _
                              ByVal nStartRec As Integer, _
                              ByVal nNumRec As Integer, _
                              ByVal afClose() As Single, _
                              ByVal afHigh() As Single, _
                              ByVal nAfterHour As Integer, _
                              ByVal nAfterMin As Integer, _
                              ByVal bPlot As Boolean, _
                              ByVal oPlot As EldeLin.CSystemPlotBase, _
                              ByVal nLineColor As Integer, _
                              ByVal nLineWidth As Short, _
                              ByVal nLineStyle As EldeLin.enuLineStyle, _
                              ByRef afOpenRangeUpper() As Single) As Boolean

        ' Returns False when the close series is missing or shorter than the requested span. The
        ' high series is indexed over the same span.
        If afClose Is Nothing OrElse afClose.Length < nStartRec + nNumRec Then
            Return False
        End If

        ' This 0:00 series is computed but never read below. Unlike the lower band, only the
        ' chosen series decides membership in the window.
        Dim afAfterSessionOffset() As Single = _
            AfterSessionOpen(oDP, 0, 0)

        Dim afAfterSessionChosen() As Single = _
            AfterSessionOpen(oDP, nAfterHour, nAfterMin)

        Dim bIsNewDay As Boolean
        Dim bPosChange As Boolean

        ReDim afOpenRangeUpper(nStartRec + nNumRec - 1)
        ' The first bar is seeded with its own high, and fPrevChangeHigh starts from it too, so
        ' bars before the first window carry that high.
        afOpenRangeUpper(nStartRec) = afHigh(nStartRec)
        Dim nPrevChange As Integer = nStartRec
        Dim fPrevChangeHigh As Single = afHigh(nStartRec)


        For i As Integer = nStartRec + 1 To nStartRec + nNumRec - 1

            '---Are you after the first bar?
            bPosChange = afAfterSessionChosen(i) = 0

            If bPosChange Then

                '---Is the previous bar after the first bar of the trading session?
                bIsNewDay = afAfterSessionChosen(i - 1) <> 0

                '  Yes, this is a new day
                If bIsNewDay Then

                    '---Plot the previous day's Range High
                    If bPlot Then
                        ' Closes the finished range as a horizontal line from its first bar to the
                        ' bar before the new one.
                        oPlot.PlotPriceLine(nPrevChange, fPrevChangeHigh, _
                            i - 1, fPrevChangeHigh, nLineColor, nLineStyle, _
                            nLineWidth)
                    End If
                    nPrevChange = i
                    ' Starts the new range from this bar's high.
                    fPrevChangeHigh = afHigh(i)

                Else
                    '  No, this is not a new day, keep adjusting the range
                    If afHigh(i) > fPrevChangeHigh Then
                        fPrevChangeHigh = afHigh(i)
                    End If

                End If
            End If

            '---Assign the range for each bar in the pattern
            afOpenRangeUpper(i) = fPrevChangeHigh

            '---Update the last point of the filter on the last bar of the plot
            If i = oDP.NumRec - 1 Then
                If bPlot Then
                    oPlot.PlotPriceLine(nPrevChange, fPrevChangeHigh, i, _
                        fPrevChangeHigh, nLineColor, nLineStyle, _
                        nLineWidth)
                End If
            End If

        Next

        Return True

    End Function

End Class
