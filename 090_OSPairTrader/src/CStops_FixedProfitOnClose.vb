' Exits a trade when a bar's close reaches a fixed profit target, the mirror of the fixed-loss
' stop. GetStop places the target above a long entry or below a short one, measured in points,
' percent, ATR multiples or forex pips according to mnUnit. CalculateExit scans closes from the
' entry bar and records the first one at or past the target. Plot draws that target across each
' trade. CalculateParam converts a given target price back into the parameter. All three choose
' the reference entry price with the same mnEntryCalcOption switch and must be kept in step with
' each other.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports EldeLin

Public Class CStops_FixedProfitOnClose
    Inherits CStopBase

#Region "Declare Constants, Variables and Types"

    'misc variables
    Private Const PROFIT_LEVEL As Int16 = 0
    ''' <summary>
    ''' Indexes into mafParamValue, matching the order of asParamName: 0 is the target distance, 1
    ''' the ATR lookback, 2 the number of bars after entry within which the target is tested.
    ''' </summary>
    Private Const ATR_PERIODS As Int16 = 1
    Private Const TIME_LIMIT As Int16 = 2

#End Region

#Region "Class Initialization Code"

    ''' <summary>
    ''' The plot, parameter, optimization and display arrays are parallel, one element per plot line
    ''' or parameter. Changing the parameter set means resizing all of them together with the index
    ''' constants.
    ''' </summary>
    Public Sub New()

        Dim sDescription As String = modLocalize.TL("Signals an exit when close price moves to the gain side of the target profit level.")

        ' Plot line values
        Dim asPlotTitle() As String = New String() {"Fixed Profit"}
        Dim alLineWidth() As Int16 = New Int16() {1}
        Dim alPlotColor() As Color = New Color() {Color.Green}
        Dim aenLineStyle() As enuLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid}

        ' parameter values
        Dim asParamName() As String = New String() {"Profit Level", "ATR Periods", "Time Limit"}
        Dim aenParamType() As enuParamType = New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}
        Dim afParamStart() As Single = New Single() {1, 14, 0}

        ' optimization values
        Dim afOptimStep() As Single = New Single() {0.5F, 6, 0}
        Dim afOptimStop() As Single = New Single() {1.5F, 22, 10}
        Dim afOptimStart() As Single = New Single() {0.25F, 4, 1}
        Dim abOptimIncrementBy() As Boolean = New Boolean() {True, True, False}

        ' display values
        Dim afParamMax() As Single = New Single() {0.5F, 6, 0}
        Dim afParamMin() As Single = New Single() {1.5F, 22, 10}
        ' Only the profit distance is flagged adjustable, consistent with ParamAdjustable.
        Dim abParamAdjust() As Boolean = New Boolean() {True, False, False}

        ' Description of the system
        MyBase.InitializeStop(True, False, enuPriceUnit.enuPriceUnitATR, False, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Fixed Profit Stop On Close", "Fixed Profit Stop On Close", _
                                     sDescription, "FPC")

        ' Plot line settings
        MyBase.InitializeDisplaySettings(asPlotTitle.Length, asPlotTitle, alPlotColor, aenLineStyle, alLineWidth)

        ' parameter settings
        MyBase.InitializeParameters(asParamName.Length, asParamName, aenParamType, afParamStart)

        ' display settings
        MyBase.InitializeParameterDisplaySettings(afParamMax, afParamMin, abParamAdjust)

        'optimization settings
        MyBase.InitializeOptimization(afOptimStep, afOptimStop, afOptimStart, abOptimIncrementBy)

    End Sub

    ''' <summary>
    ''' Appends the unit word for mnUnit to mafParamValue(0); a value of 2 in percent mode gives "a
    ''' target of 2 percent." An unknown unit asserts in debug builds and returns the text without a
    ''' unit.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Select Case mnUnit
                Case enuPriceUnit.enuPriceUnitPoints
                    Return "Fixed Profit Stop On Close with a target of " & mafParamValue(0).ToString & " points."
                Case enuPriceUnit.enuPriceUnitPercent
                    Return "Fixed Profit Stop On Close with a target of " & mafParamValue(0).ToString & " percent."
                Case enuPriceUnit.enuPriceUnitATR
                    Return "Fixed Profit Stop On Close with a target of " & mafParamValue(0).ToString & " ATR."
                Case enuPriceUnit.enuPriceUnitPip
                    Return "Fixed Profit Stop On Close with a target of " & mafParamValue(0).ToString & " PIP."
                Case Else
                    Debug.Assert(False, "")
                    Return "Fixed Profit Stop On Close with a target of " & mafParamValue(0).ToString & "."
            End Select
        End Get
    End Property

#End Region

#Region "Exit Signal Generating Code (CalculateExit)"

    'Purpose:   Checks if the profit target was reached
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
                                       ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, _
                                       ByVal anLongAdvisor() As Int16, ByVal anShortAdvisor() As Int16, ByRef tExitInfo As INSStops.TypeExitInfo)
        Dim afPrice() As Single
        Dim afClose() As Single
        Dim fStopLevel As Single
        Dim nCount As Integer

        ' Without an entry bar, or in ATR mode with a non-positive lookback, the method leaves
        ' tExitInfo untouched, including bActive.
        If lEntryRec <= 0 Then Exit Sub
        If mafParamValue(ATR_PERIODS) <= 0.0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub

        ' Picks the reference price: the passed entry value, the entry bar's open, or the previous
        ' bar's close. With enuHighLow it takes the previous bar's high for a long and its low for
        ' a short, the opposite sides from the fixed-loss stop. The same switch appears in
        ' CalculateParam and Plot, and all three copies must agree for the plotted target to match
        ' the tested one.
        Select Case mnEntryCalcOption
            Case INSStops.enuEntryCalcOptions.enuEntry
            Case INSStops.enuEntryCalcOptions.enuOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INSStops.enuEntryCalcOptions.enuClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INSStops.enuEntryCalcOptions.enuHighLow
                If bLong = True Then
                    fEntryValue = oDP.High(lEntryRec - 1)
                Else
                    fEntryValue = oDP.Low(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' Marked active before scanning, so the target counts as active even when it is never
        ' reached.
        tExitInfo.bActive = True

        'Get Stop Level
        fStopLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue)

        'Calculate Exit Bar Shift for possible time stop
        Dim lExitBar As Integer 'the bar number after time stop shift

        ' The time limit only shortens the window; it sets no exit of its own. With entry bar 50,
        ' a limit of 10 and an incoming exit bar of 80, closes 50 through 60 are checked. With no
        ' limit, or a limit reaching past bar 80, the window ends at the incoming exit bar.
        If mafParamValue(TIME_LIMIT) > 0 Then 'there is a time stop

            ' Only if time stop is less than actual exit bar
            If lEntryRec + mafParamValue(TIME_LIMIT) < tExitInfo.nExitBar Then  'there is a time stop
                lExitBar = lEntryRec + CType(mafParamValue(TIME_LIMIT), Integer)
            Else
                lExitBar = tExitInfo.nExitBar
            End If
        Else ' no time stop
            lExitBar = tExitInfo.nExitBar
        End If

        afPrice = oDP.ArrClose
        afClose = oDP.ArrClose

        ' A long takes the first close at or above the target, a short the first close at or below
        ' it, with both loop bounds inclusive. The scan stops at the incoming nExitBar, so the
        ' exit can only stay where it is or move earlier. When nothing triggers, nExitBar and
        ' nSigExit keep their previous values.
        If bLong = True Then
            For nCount = lEntryRec To lExitBar
                If afClose(nCount) >= fStopLevel Then
                    tExitInfo.nExitBar = nCount
                    tExitInfo.nSigExit = enuStops.enuStopFixedProfit
                    Exit Sub
                End If
            Next
        Else
            For nCount = lEntryRec To lExitBar
                If afClose(nCount) <= fStopLevel Then
                    tExitInfo.nExitBar = nCount
                    tExitInfo.nSigExit = enuStops.enuStopFixedProfit
                    Exit Sub
                End If
            Next
        End If

    End Sub

#End Region

#Region "Stop Level Calculation (CalculateParam)"
    ''' <summary>
    ''' Inverse of GetStop: converts a target price given in fStopLevel into the profit-level
    ''' parameter in the current unit. For a long entry of 100 and a target of 104 the distance is
    ''' 4. That gives 4 points, 4 percent, or 2 when the ATR is 2. fStopLevel is only read.
    ''' </summary>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, _
                                        ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, _
                                        ByVal lEndRec As Integer, ByVal bLong As Boolean)
        Dim fAbsStopLevel As Single
        Dim fATR As Single

        If lEntryRec <= 0.0 Then Exit Sub
        If mafParamValue(ATR_PERIODS) <= 0.0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub

        Select Case mnEntryCalcOption
            Case INSStops.enuEntryCalcOptions.enuEntry
            Case INSStops.enuEntryCalcOptions.enuOpen
                fEntryValue = oDP.Open(lEntryRec)
            Case INSStops.enuEntryCalcOptions.enuClose
                fEntryValue = oDP.Close(lEntryRec - 1)
            Case INSStops.enuEntryCalcOptions.enuHighLow
                If bLong = True Then
                    fEntryValue = oDP.High(lEntryRec - 1)
                Else
                    fEntryValue = oDP.Low(lEntryRec - 1)
                End If
            Case Else
                Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        ' Target minus entry for a long and entry minus target for a short, so a target placed on
        ' the gain side gives a positive distance.
        fAbsStopLevel = CType(IIf(bLong, fStopLevel - fEntryValue, fEntryValue - fStopLevel), Single)

        If mnUnit = enuPriceUnit.enuPriceUnitATR Then
            fATR = oDP.ATREx(lEntryRec - 1, CType(mafParamValue(ATR_PERIODS), Integer))
            ' A non-positive or out-of-range ATR leaves the parameter unchanged instead of
            ' dividing by it.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0.0 Then
                mafParamValue(PROFIT_LEVEL) = fAbsStopLevel / fATR
            End If

        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
            mafParamValue(PROFIT_LEVEL) = 100 * fAbsStopLevel / fEntryValue
        ElseIf (mnUnit = enuPriceUnit.enuPriceUnitPip) AndAlso (oDP.SymbolType = enuSymbolType.enuSymbolTypeForex) Then
            ' Pip conversion is done only for forex symbols; other symbols in pip mode, like
            ' points mode, store the raw price distance.
            mafParamValue(PROFIT_LEVEL) = fAbsStopLevel / CSng(oDP.ProfitData.Pip)
        Else
            mafParamValue(PROFIT_LEVEL) = fAbsStopLevel
        End If
    End Sub
#End Region

#Region "System - Specific Stop Calculation (GetStop)"

    'Purpose:   Calculates the stop level
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single) As Single
        ' Turns the parameter into a price distance and adds it on the gain side of the entry
        ' value: above for a long, below for a short. The result is rounded to the tick size. In
        ' ATR mode, a level of 1 with an ATR of 2.5 and a short entry of 100 gives 100 − 2.5 =
        ' 97.5 before rounding.
        Dim fStopLevel As Single
        Dim fATR As Single

        If mnUnit = enuPriceUnit.enuPriceUnitATR Then
            fATR = oDP.ATREx(lEntryRec - 1, CType(mafParamValue(ATR_PERIODS), Integer))
            ' The ATR is measured over the bars before entry. If it is not a usable positive
            ' value, the distance falls back to 1% of the entry value, e.g. 1.0 for an entry of
            ' 100.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0.0 Then
                fStopLevel = mafParamValue(PROFIT_LEVEL) * fATR
            Else
                fStopLevel = fEntryValue * 0.01F
            End If
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
            ' Percent mode: an entry of 100 with a level of 3 puts the target 3.0 away.
            fStopLevel = fEntryValue * mafParamValue(PROFIT_LEVEL) / 100.0F
        ElseIf (mnUnit = enuPriceUnit.enuPriceUnitPip) AndAlso (oDP.SymbolType = enuSymbolType.enuSymbolTypeForex) Then
            fStopLevel = mafParamValue(PROFIT_LEVEL) * CSng(oDP.ProfitData.Pip)
        Else
            fStopLevel = mafParamValue(PROFIT_LEVEL)
        End If
        Return RoundLevel(fEntryValue + CType(IIf(bLong, fStopLevel, -fStopLevel), Single), oDP.TickSize)
    End Function

#End Region

#Region "Plot Code (Plot)"

    ' Purpose:   Plots the stop level on the chart
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                              ByVal oPlot As CSystemPlotBase, _
                              ByVal anLongAdvisor() As Int16, ByVal anShortAdvisor() As Int16)
        Dim avStopY As Single()()   'Y - coordinates of the stop line
        Dim avStopX As Single()()   'X - coordinates of the stop line
        Dim abStopEnd As Integer() 'End of segment signals
        Dim aiLineColor As Int16()  'Colors of the line segments
        Dim anNumSegments As Integer
        Dim fStopLevel As Single
        Dim lEntryRec As Integer
        Dim lExitRec As Integer
        Dim lNextRec As Integer
        Dim lEndRec As Integer
        Dim bLongTrade As Boolean
        Dim fEntryValue As Single   'entry price
        Dim bTradeValid As Boolean
        Dim afPrice() As Single
        Dim afPrice2() As Single

        ' Nothing is drawn when there are no records, or in ATR mode with a non-positive lookback.
        If oDP.NumRec <= 0 Then Exit Sub
        If mafParamValue(ATR_PERIODS) <= 0.0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub    'can't calculate avg true range

        If mbUseClosePrice Then
            afPrice = oDP.ArrClose()
            afPrice2 = oDP.ArrClose
        Else
            afPrice = oDP.ArrHigh()
            afPrice2 = oDP.ArrLow
        End If

        ' Visits each trade through GetNextTrade, starting from record 0 and then from the
        ' previous trade's lNextRec. The loop stops when no trade is returned or the entry record
        ' is not positive.
        bTradeValid = oSignals.GetNextTrade(0, lEntryRec, lExitRec, lNextRec, lEndRec, fEntryValue, bLongTrade)
        Do While bTradeValid And lEntryRec > 0

            If mafParamValue(TIME_LIMIT) > 0 Then ' trades longer than TimeLimit are drawn up to it, as CalculateExit tests them
                If lExitRec > lEntryRec + mafParamValue(TIME_LIMIT) Then lExitRec = lEntryRec + CType(mafParamValue(TIME_LIMIT), Integer)
            End If

            'Calculate Entry Value depending on entry calculation option
            Select Case mnEntryCalcOption
                Case INSStops.enuEntryCalcOptions.enuEntry
                Case INSStops.enuEntryCalcOptions.enuOpen
                    fEntryValue = oDP.Open(lEntryRec)
                Case INSStops.enuEntryCalcOptions.enuClose
                    fEntryValue = oDP.Close(lEntryRec - 1)
                Case INSStops.enuEntryCalcOptions.enuHighLow
                    If bLongTrade = True Then
                        fEntryValue = oDP.High(lEntryRec - 1)
                    Else
                        fEntryValue = oDP.Low(lEntryRec - 1)
                    End If
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            fStopLevel = GetStop(oDP, oIndicators, bLongTrade, lEntryRec, fEntryValue)

            ' Adds a flat segment at the trade's target from entry to the possibly time-limited
            ' exit. Segments accumulate in the arrays above and are all drawn by one
            ' PlotPriceMultiLine call across the full record range.
            PlotLine(lEntryRec, fStopLevel, lExitRec, fStopLevel, 0, avStopX, avStopY, abStopEnd, aiLineColor, anNumSegments)

            bTradeValid = oSignals.GetNextTrade(lNextRec, lEntryRec, lExitRec, lNextRec, lEndRec, fEntryValue, bLongTrade)
        Loop

        'Plot The Stops
        PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, avStopX, avStopY, abStopEnd, aiLineColor, anNumSegments, manLineColor, manLineStyle, manLineWidth)

    End Sub

#End Region

#Region " ParamAdjustable "
    ''' <summary>
    ''' Reports True only for index 0, so the profit distance is the only adjustable parameter.
    ''' </summary>
    Default Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Return nParamIndex = 0
        End Get
    End Property
#End Region

End Class
