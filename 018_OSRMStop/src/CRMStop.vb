Option Strict On
Option Explicit On

Imports EldeLin


''' <summary>
''' Trailing stop set beyond the lowest low (long) or highest high (short) of the bars before a
''' given bar, offset by a cushion in ATR, percent, pips or points.
''' </summary>
Public Class CRMStop
    Inherits CStopBase

#Region "Class Initialization"

    Public Overrides ReadOnly Property Summary() As String
        Get
            Select Case mnUnit
                Case enuPriceUnit.enuPriceUnitATR
                    Return "Relative Minimum Stop with a look back of " & Format(mafParamValue(c_nPeriods)) & " periods, and a cushion of " & mafParamValue(c_nCushion).ToString & " ATR."
                Case enuPriceUnit.enuPriceUnitPercent
                    Return "Relative Minimum Stop with a look back of " & Format(mafParamValue(c_nPeriods)) & " periods, and a cushion of " & mafParamValue(c_nCushion).ToString & " percent."
                Case enuPriceUnit.enuPriceUnitPip
                    Return "Relative Minimum Stop with a look back of " & Format(mafParamValue(c_nPeriods)) & " periods, and a cushion of " & mafParamValue(c_nCushion).ToString & " PIP."
                Case enuPriceUnit.enuPriceUnitPoints
                    Return "Relative Minimum Stop with a look back of " & Format(mafParamValue(c_nPeriods)) & " periods, and a cushion of " & mafParamValue(c_nCushion).ToString & " points."
                Case Else
                    Debug.Assert(False)
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Sets up three parameters indexed by c_nPeriods, c_nCushion and c_nATRBars, and every array
    ''' below is ordered by those indexes.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim sDescription As String = "Goes back in the data until a defined high/low point is detected over a given number" & _
                                     " of periods back."

        ' Stop Name and base parameter type initialization
        InitializeStop(False, True, enuPriceUnit.enuPriceUnitPoints, True, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        ' Signal Name and chart indicator type initialization
        InitializeDescription("Relative Minimum Stop", "Relative Minimum Stop", sDescription, "RM")

        ' possible line color initialization
        Dim anColor() As System.Drawing.Color = {System.Drawing.Color.Red, System.Drawing.Color.DarkGray}
        ' possible line style initialization
        Dim anStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDot}

        ' Signal Plotting initialization
        InitializeDisplaySettings(2, Nothing, anColor, anStyle, Nothing)

        ' System Parameters array creation
        Dim asParamName(2) As String
        ' Upper bound 2 gives three slots, one per parameter constant.
        Dim aenuParamType(2) As enuParamType
        Dim afParamDefault(2) As Single

        ' Number of periods
        asParamName(c_nPeriods) = "Periods"
        aenuParamType(c_nPeriods) = enuParamType.enuParamTypeInteger
        afParamDefault(c_nPeriods) = 7

        ' Cushion off the minimum currency value
        asParamName(c_nCushion) = "Cushion"
        ' No default is set, so the cushion starts at 0.
        aenuParamType(c_nCushion) = enuParamType.enuParamTypeFloat

        ' Number of bars ATR
        asParamName(c_nATRBars) = "ATR Periods"
        aenuParamType(c_nATRBars) = enuParamType.enuParamTypeInteger
        afParamDefault(c_nATRBars) = 14

        ' Parameter types initialization
        InitializeParameters(3, asParamName, aenuParamType, afParamDefault)

        ' Parameter subtypes initialization
        Dim aafMinValue() As Single = {5, 0, 6}
        ' Display range per parameter: Periods 5 to 14, Cushion 0 to 3, ATR Periods 6 to 22.
        Dim aafMaxValue() As Single = {14, 3, 22}

        InitializeParameterDisplaySettings(aafMinValue, aafMaxValue, Nothing, Nothing, Nothing, Nothing)

        ' Parameter optimization initialization
        Dim afMin() As Single = {5, 0, 6}
        ' Optimization tries cushions 0, 0.5, 1, 1.5 and 2, and ATR periods 6, 10, 14, 18 and 22.
        Dim afMax() As Single = {14, 2, 22}
        Dim afStep() As Single = {1, 0.5, 4}
        ' Periods stays fixed during optimization, and only the cushion and ATR periods vary.
        Dim abOptimization() As Boolean = {False, True, True}

        InitializeOptimization(afMin, afMax, afStep, abOptimization)

    End Sub

#End Region

#Region "Class Public Methods"            ' Class public methods


    ' This procedure takes care of calculating the stop value whenever the system signals an exit
    ' It is called only once at the first bar of the exit period
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                                       ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                       ByVal lEntryRec As Integer, ByVal fEntryValue As Single, _
                                       ByVal bCloseThruStop As Boolean, _
                                       ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
                                       ByRef tExitInfo As INSStops.TypeExitInfo)

        Dim fCushion As Single

        ' This parameter, lEntryRec is zero when the system is first laoded but no signal has been calculated yet.
        ' At that time this function has no reason to be called yet
        If lEntryRec <= 0 Then
            Exit Sub
        End If

        ' The ATR unit needs a positive ATR period count; without one, tExitInfo is left
        ' untouched.
        If mafParamValue(c_nATRBars) <= 0 And mnUnit = enuPriceUnit.enuPriceUnitATR Then
            Exit Sub
        End If

        ' The previous-bar options read record lEntryRec - 1, which the guard above keeps at 0 or
        ' more.
        Select Case mnEntryCalcOption
            Case INSStops.enuEntryCalcOptions.enuEntry
                ' Do nothing, fEntryValue has already been set by the calling program
            Case INSStops.enuEntryCalcOptions.enuOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INSStops.enuEntryCalcOptions.enuClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INSStops.enuEntryCalcOptions.enuHighLow
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select


        ' Stop activated right away
        tExitInfo.bActive = True

        ' Get the stop level for the entry bar
        tExitInfo.fCurrentLossLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, fCushion)
        ' Each loop pass first copies the next level into the current one, so both must start at
        ' the entry-bar stop.
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

        ' What prices will we be using tp detect exits
        Dim farrHigh() As Single
        Dim farrLow() As Single
        ' With close-through-stop both arrays hold closes, so only a close at or beyond the stop
        ' counts as an exit.
        If bCloseThruStop Then
            farrHigh = oDP.ArrClose()
            farrLow = oDP.ArrClose()
        Else
            farrHigh = oDP.ArrHigh()
            farrLow = oDP.ArrLow()
        End If

        Dim lRec As Integer

        ' Loop from the first to the last bar to find the first exit point 
        ' (if any)
        If bLong Then

            ' Scans up to the incoming nExitBar, which the caller must set to the last bar to
            ' check. If no bar touches the stop, nExitBar and nSigExit keep their incoming values.
            For lRec = lEntryRec To tExitInfo.nExitBar

                ' The level for bar lRec came from GetStop at lRec - 1, which reads only bars up
                ' to lRec - 2, so the second bar reuses the entry-bar level. Levels are recomputed
                ' each bar and can move against the trade as well as with it.
                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                ' Check if price traded below the stop level at this bar
                If farrLow(lRec) <= tExitInfo.fCurrentLossLevel Then

                    ' Touching the level counts as an exit, and the first such bar ends the scan.
                    tExitInfo.nExitBar = lRec
                    tExitInfo.nSigExit = enuStops.enuStopFixedLoss
                    Exit For

                End If

                ' Update the stop level for the next bar
                tExitInfo.fNextLossLevel = GetStop(oDP, oIndicators, bLong, lRec, fEntryValue, fCushion)

            Next lRec

        Else

            ' Mirror of the long loop: a high at or above the level exits.
            For lRec = lEntryRec To tExitInfo.nExitBar

                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                ' Check if price traded above the stop level at this bar
                If farrHigh(lRec) >= tExitInfo.fCurrentLossLevel Then

                    tExitInfo.nExitBar = lRec
                    tExitInfo.nSigExit = enuStops.enuStopFixedLoss
                    Exit For

                End If

                ' Update the stop level for the next bar
                tExitInfo.fNextLossLevel = GetStop(oDP, oIndicators, bLong, lRec, fEntryValue, fCushion)

            Next lRec

        End If

    End Sub

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                              ByVal oSignals As CSignalsBase, _
                              ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotBase, _
                              ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)

        Dim afX()() As Single
        Dim afY()() As Single
        Dim anNumPoints() As Integer
        Dim anStyleIndex() As Short

        ' GetPlotInfo fills the segment arrays and returns how many lines they hold. The plot
        ' spans records 0 to NumRec - 1.
        Dim nLines As Integer = Me.GetPlotInfo(oDP, oSignals, oIndicators, anLongAdvisor, anShortAdvisor, _
                                               afX, afY, anStyleIndex, anNumPoints)

        ' Call the library's function to plot the lines on the data panel provided
        modStops.PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, anStyleIndex, nLines, _
                                        manLineColor, manLineStyle, manLineWidth)

    End Sub
    ''' <summary>
    ''' Builds step lines for every trade: horizontal stretches at each stop level (style index 0)
    ''' joined by vertical steps (style index 1). Returns 0 when nothing can be drawn.
    ''' </summary>
    Public Overrides Function GetPlotInfo(ByVal oDP As CNSDPBase, _
                                         ByVal oSignals As CSignalsBase, _
                                         ByVal oIndicators As CIndicatorLibBase, _
                                         ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
                                         ByRef afX()() As Single, ByRef afY()() As Single, _
                                         ByRef anStyleIndex() As Short, ByRef anNumPoints() As Integer) As Integer

        Dim lEndRec As Integer
        Dim bMoreData As Boolean
        Dim bLong As Boolean
        Dim lEntryRec As Integer
        Dim lStartRec As Integer
        Dim lNextRec As Integer
        Dim lExitRec As Integer

        Dim fEntryValue As Single
        Dim fStopLevel As Single
        Dim fOldStopLevel As Single

        Dim fCushion As Single
        Dim lEndOfTrade As Integer


        ' This parameter, lEntryRec is zero when the system is first laoded but no signal has been calculated yet.
        ' At that time this function has no reason to be called yet
        If oDP.NumRec <= 0 Then
            ' With no records there is nothing to draw.
            Return 0
        End If

        If mafParamValue(c_nATRBars) <= 0 And mnUnit = enuPriceUnit.enuPriceUnitATR Then
            Return 0
        End If

        ' The scan starts at record 0, and each later call resumes from the lNextRec returned by
        ' the call before it.
        bMoreData = oSignals.GetNextTrade(0, lEntryRec, lEndOfTrade, lNextRec, _
                                          lExitRec, fEntryValue, bLong)

        ' A trade with entry record 0 ends the loop, since GetStop would then read record -1.
        Do While bMoreData And lEntryRec > 0

            Select Case mnEntryCalcOption
                Case INSStops.enuEntryCalcOptions.enuEntry
                    ' Do nothing, fEntryValue has already been set by the calling program
                Case INSStops.enuEntryCalcOptions.enuOpen
                    fEntryValue = oDP.Open(lEntryRec)
                Case INSStops.enuEntryCalcOptions.enuClose
                    fEntryValue = oDP.Close(lEntryRec - 1)
                Case INSStops.enuEntryCalcOptions.enuHighLow
                    If bLong Then
                        fEntryValue = oDP.Low(lEntryRec - 1)
                    Else
                        fEntryValue = oDP.High(lEntryRec - 1)
                    End If
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            ' Instead of getting it again it could have been passed as a parameter
            fStopLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, fCushion)

            lStartRec = lEntryRec

            ' The first pass repeats the entry-bar stop, so no step is drawn on the entry bar.
            For lEndRec = lEntryRec To lEndOfTrade

                fOldStopLevel = fStopLevel

                fStopLevel = GetStop(oDP, oIndicators, bLong, lEndRec, fEntryValue, fCushion)


                ' Plot only if there's been a change
                If fOldStopLevel <> fStopLevel Then
                    ' GetPlotInfo is the function's own result. It starts at 0 and serves as the
                    ' running line count for every PlotLine call.
                    modStops.PlotLine(lStartRec, fOldStopLevel, lEndRec, fOldStopLevel, _
                                          0, _
                                          afX, afY, anNumPoints, anStyleIndex, GetPlotInfo)

                    ' Only draw vertical lines if not the end of a trade
                    If lEndRec <> lEndOfTrade Then

                        ' Vertical step at the change bar, and the next horizontal stretch starts
                        ' here.
                        modStops.PlotLine(lEndRec, fOldStopLevel, lEndRec, fStopLevel, _
                                              1, _
                                              afX, afY, anNumPoints, anStyleIndex, GetPlotInfo)

                        lStartRec = lEndRec
                        ' Equal levels let the check after the loop draw the final stretch. A
                        ' change on lEndOfTrade leaves them unequal, because that stretch already
                        ' reaches the trade end.
                        fOldStopLevel = fStopLevel

                    End If


                End If

            Next lEndRec

            ' Make sure we plot the last horizontal line always
            If fOldStopLevel = fStopLevel Then
                modStops.PlotLine(lStartRec, fStopLevel, lEndOfTrade, fStopLevel, _
                                      0, _
                                      afX, afY, anNumPoints, anStyleIndex, GetPlotInfo)
            End If

            ' The search for the next trade resumes where the previous one left off.
            bMoreData = oSignals.GetNextTrade(lNextRec, lEntryRec, lEndOfTrade, lNextRec, _
                                              lExitRec, fEntryValue, bLong)

        Loop

    End Function
    ' This procedure takes care of calculating the stop parameter given a level (the param at the last bar).
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, _
                                        ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                        ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        ' Only the cushion parameter is written. It becomes the cushion that would put the stop at
        ' fStopLevel on lEndRec, with all other parameters kept as they are.
        Dim fCushion As Single
        Dim fNewStopLevel As Single
        Dim fDiff As Single
        Dim fATREx As Single

        ' This parameter, lEntryRec is zero when the system is first laoded but no signal has been calculated yet.
        ' At that time this function has no reason to be called yet
        If lEntryRec <= 0 Then
            Exit Sub
        End If

        ' No sense calculating the parameter if there's no stop given
        If fStopLevel <= 0 Then

            ' A level of 0 or below leaves the cushion unchanged.
            Exit Sub

        End If

        ' Same ATR-period guard as in CalculateExit.
        If mafParamValue(c_nATRBars) <= 0 And mnUnit = enuPriceUnit.enuPriceUnitATR Then
            Exit Sub
        End If

        ' Same entry value override as in CalculateExit. The percent conversion below divides by
        ' this value.
        Select Case mnEntryCalcOption
            Case INSStops.enuEntryCalcOptions.enuEntry
                ' Do nothing, fEntryValue has already been set by the calling program
            Case INSStops.enuEntryCalcOptions.enuOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INSStops.enuEntryCalcOptions.enuClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INSStops.enuEntryCalcOptions.enuHighLow
                If bLong Then
                    fEntryValue = oDP.Low(lEntryRec - 1)
                Else
                    fEntryValue = oDP.High(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' Get the current stop as if we entered with the given stop already
        fNewStopLevel = GetStop(oDP, oIndicators, bLong, lEndRec, fEntryValue, fCushion)

        ' Make the difference positive
        fNewStopLevel = fNewStopLevel + CType(IIf(bLong, fCushion, -fCushion), Single)

        ' The difference is calculated here
        fDiff = CType(IIf(bLong, fNewStopLevel - fStopLevel, fStopLevel - fNewStopLevel), Single)

        ' After adding the cushion back, fNewStopLevel holds the base extreme, up to any change
        ' RoundLevel made. Example, long: extreme 100 and stop 98 give fDiff 2, so ATR 4 gives a
        ' cushion of 0.5 and entry 105 gives about 1.9 percent. A stop above the extreme for a
        ' long gives a negative cushion, which nothing clamps. A zero entry value in percent
        ' yields infinity or NaN rather than an exception. Non-Forex symbols with the PIP unit
        ' fall through to points, as in GetStop.
        If mnUnit = enuPriceUnit.enuPriceUnitATR Then

            ' Calculate the correspondign cushion parameter
            fATREx = oDP.ATREx(lEndRec - 1, CInt(mafParamValue(c_nATRBars)))
            ' An ATR outside plus or minus 1e38, or not above zero, leaves the cushion unchanged.
            If fATREx > -1.0E+38 And fATREx < 1.0E+38 And fATREx > 0 Then
                mafParamValue(c_nCushion) = fDiff / fATREx
            End If

        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then

            ' In this case the parameter is the percentage cushion
            mafParamValue(c_nCushion) = 100 * fDiff / fEntryValue

        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip And oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then

            ' In this case the parameter is the pip amount
            mafParamValue(c_nCushion) = fDiff / CSng(oDP.ProfitData.Pip)

        Else

            ' In this case the parameter is the Dollar amount
            mafParamValue(c_nCushion) = fDiff

        End If

    End Sub

#End Region

#Region "Class Property Methods"          ' Class property methods

    ''' <summary>
    ''' Only the cushion is adjustable, matching CalculateParam, which writes only the cushion.
    ''' </summary>
    Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Select Case nParamIndex              ' Examine user's selection.

                Case c_nCushion   ' Multiplier parameter.
                    Return True

                Case Else    ' Voluntarily ignore the other parameters.
                    Return False

            End Select
        End Get
    End Property

#End Region

#Region "Class Private Methods"           ' Class utility methods

    ' Calculates the stop for a given day
    Private Function GetStop(ByVal oDP As INSDP, ByVal oIndicators As INSIndicatorLib, _
                              ByVal bLong As Boolean, ByVal lEntryRec As Integer, _
                              ByVal fEntryValue As Single, ByRef fCushion As Single) As Single

        ' Requires lEntryRec of at least 1, since record lEntryRec - 1 is always read. Only bars
        ' before lEntryRec are scanned. fCushion returns the price cushion used, so CalculateParam
        ' can add it back.
        Dim fBaseStop As Single
        Dim lRec As Integer
        Dim lLookBack As Integer
        Dim lPeriods As Integer
        Dim fATREx As Single
        Dim lLastBar As Integer
        Dim farrPriceUsed() As Single


        ' CShort rounds to the nearest whole number with ties to even, so 6.5 gives 6 and 7.5
        ' gives 8.
        lPeriods = CShort(mafParamValue(c_nPeriods))

        ' How far do we have to look back to find the lowest value
        lLookBack = lEntryRec - 1

        ' make sure the number of bars is never past the beginning of the data
        If (lLookBack - lPeriods) <= 0 Then
            ' Clamping stops the scan at record 0. Example: lEntryRec 5 with Periods 7 gives
            ' lLookBack 4, so records 4 down to 0 are scanned.
            lPeriods = lLookBack
        End If

        ' Get the prices used for this stop 
        If bLong And Not mbUseClosePrice Then
            ' Long stops use lows and short stops use highs, unless close prices are selected, in
            ' which case both use closes.
            farrPriceUsed = oDP.ArrLow
        ElseIf Not bLong And Not mbUseClosePrice Then
            farrPriceUsed = oDP.ArrHigh
        ElseIf bLong Then
            farrPriceUsed = oDP.ArrClose
        ElseIf Not bLong Then
            farrPriceUsed = oDP.ArrClose
        End If

        ' Grab the entry exit prices specified in the stop and initialize the stop level
        If bLong Then
            fBaseStop = farrPriceUsed(lLookBack)
        Else
            fBaseStop = farrPriceUsed(lLookBack)
        End If

        ' Initialize the base stop with the last bar price
        lLastBar = lLookBack
        ' Starting point of the search for base high/low
        lLookBack = lLookBack - lPeriods

        ' The range is inclusive, so Periods + 1 bars are scanned: lEntryRec 20 with Periods 7
        ' scans records 19 down to 12.
        For lRec = lLastBar To lLookBack Step -1

            If bLong Then
                If farrPriceUsed(lRec) < fBaseStop Then
                    fBaseStop = farrPriceUsed(lRec)
                End If
            Else
                If farrPriceUsed(lRec) > fBaseStop Then
                    fBaseStop = farrPriceUsed(lRec)
                End If
            End If

        Next

        ' If using ATR multiplied it by the current ATR
        If mnUnit = enuPriceUnit.enuPriceUnitATR Then
            ' ATR is read at the bar before lEntryRec. An ATR outside plus or minus 1e38, or not
            ' above zero, falls back to 1 percent of the entry value; entry 50 gives a cushion of
            ' 0.5.
            fATREx = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(c_nATRBars)))
            If fATREx > -1.0E+38 And fATREx < 1.0E+38 And fATREx > 0 Then
                fCushion = mafParamValue(c_nCushion) * fATREx
            Else
                fCushion = fEntryValue * 0.01F
            End If
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
            ' Entry 200 with a cushion of 1.5 gives 3.
            fCushion = fEntryValue * mafParamValue(c_nCushion) / 100.0F
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip And oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
            ' Pips apply only to Forex symbols, and any other symbol takes the cushion as points.
            fCushion = mafParamValue(c_nCushion) * CType(oDP.ProfitData.Pip, Single)
        Else
            fCushion = mafParamValue(c_nCushion)
        End If

        ' Long stops sit below the extreme and short stops above it. A low of 100 with a cushion
        ' of 2 gives 98 before RoundLevel applies TickSize.
        Return RoundLevel(fBaseStop + CType(IIf(bLong, -fCushion, fCushion), Single), oDP.TickSize)

    End Function

#End Region

#Region "Class Constants"                 ' Class specific constants

    ''' <summary>
    ''' These indexes order every parameter array in the constructor, so 0, 1 and 2 must stay
    ''' matched to those literal lists.
    ''' </summary>
    Private Const c_nPeriods As Integer = 0         ' Indicates which is the Periods parameter

    Private Const c_nCushion As Integer = 1     ' Indicates which is the Cushion parameter 

    Private Const c_nATRBars As Integer = 2     ' Indicates which is the ATRBars parameter 

#End Region

End Class
