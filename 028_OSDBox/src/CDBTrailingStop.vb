' Computes a trailing stop from Darvas boxes, tests trades against it, draws it on the chart and
' works its offset back out of a given stop level. GetStop is the core: it finds the latest
' complete box before a bar whose close lies outside that box. It places the level a percentage of
' the box height inside it, measured up from the bottom for longs and down from the top for
' shorts. CalculateExit and Plot call GetStop bar by bar. GetStop and CalculateParam share the
' cached box arrays, rebuilding them with indDarvas when the symbol changes or the arrays are too
' short. Option Compare Text makes the StrComp symbol checks ignore case.
Option Compare Text

Imports System.Drawing
Imports EldeLin

''' <summary>
''' Constains Darvas Box Stops.
''' </summary>
Public Class CDBTrailingStop
    Inherits EldeLin.CStopBase

#Region " Methods "

    ' ****************************************************************
    ' New
    ' ****************************************************************
    Public Sub New()

        InitializeStop(True, True, _
            enuPriceUnit.enuPriceUnitPip, False, True, False, _
            INSStops.enuEntryCalcOptions.enuHighLow, False)

        ' Passes the display name twice, the long description and the short code DT shown for this
        ' stop.
        InitializeDescription( _
            "Darvas Box Classic Trailing Stop", _
            "Darvas Box Classic Trailing Stop", _
            "Signals an exit when price crosses the top of the box (minus the offset percentage) for shorts and the bottom (plus the offset percentage) for longs.", _
            "DT")

        ' Style slot 0 (red, solid) draws the flat stop levels in Plot, and slot 1 (white, dashed)
        ' draws the vertical steps where the level moves.
        InitializeDisplaySettings( _
            2, Nothing, _
            New Color() {Color.Red, Color.White}, _
            New EldeLin.enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDash}, Nothing)

        ' The one parameter is the offset as a percentage of box height; at the default of 50 the
        ' stop sits at mid-box for both longs and shorts.
        InitializeParameters( _
            1, _
            New String() {"Percent Offset"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat}, _
            New Single() {50.0F})
        ' Optimization sweeps the offset from 0 to 100 in steps of 1.
        InitializeOptimization( _
            New Single() {0.0!}, _
            New Single() {100}, _
            New Single() {1.0!}, _
            New Boolean() {True})
    End Sub

#Region "Class Data"

    ''' <summary>
    ''' Starts with one element so Length can be read before the first indDarvas call, and any
    ''' request for bar 1 or later forces that call. After it, holds the box top for each bar of the
    ''' symbol in msSymbol.
    ''' </summary>
    Private mafTops(0) As Single
    ''' <summary>
    ''' Box bottom for each bar, filled by the same indDarvas call as mafTops and indexed by the
    ''' same bar number.
    ''' </summary>
    Private mafBottoms() As Single
    ''' <summary>
    ''' Per-bar flag from indDarvas; GetStop and CalculateParam take levels only from bars where it
    ''' is True.
    ''' </summary>
    Private mabCompleteBox() As Boolean

#End Region

    ''' <summary>
    ''' Builds the display text from the offset, choosing the wording by the price unit in mnUnit.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Dim sSummary As String
            Select Case mnUnit
                Case enuPriceUnit.enuPriceUnitPip
                    sSummary = "Darvas Box Trailing Stop with " & CStr(mafParamValue(0)) & " points offset."
                Case enuPriceUnit.enuPriceUnitPercent
                    sSummary = "Darvas Box Trailing Stop with " & CStr(mafParamValue(0)) & "% offset."
                Case enuPriceUnit.enuPriceUnitATR
                    sSummary = "Darvas Box Trailing Stop with " & CStr(mafParamValue(0)) & " ATR."
                Case enuPriceUnit.enuPriceUnitPoints
                    sSummary = "Darvas Box Trailing Stop with " & CStr(mafParamValue(0)) & " PIP."

                Case Else
                    ' A unit not listed above trips this assertion in debug builds.
                    Debug.Assert(False, "")
            End Select

            Return sSummary
        End Get
    End Property

    ' ******************************************************************
    ' CalculateExit
    ' ******************************************************************
    ''' <include path='docs/CStopBase.xml' path="//MyMember[@name='CalculateExit']"/>
    Public Overrides Sub CalculateExit( _
            ByVal bLong As Boolean, _
            ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal lEntryRec As Integer, _
            ByVal fEntryValue As Single, _
            ByVal bCloseThruStop As Boolean, _
            ByVal anLongAdvisor() As Int16, _
            ByVal anShortAdvisor() As Int16, _
            ByRef tExitInfo As INSStops.TypeExitInfo)


        ' An entry at bar 0 or below leaves tExitInfo untouched, so bActive is not set for that
        ' trade.
        If lEntryRec <= 0 Then
            Exit Sub
        End If

        Dim afHigh As Single()
        Dim afLow As Single()
        ' With bCloseThruStop only a close can hit the stop, so both the long test and the short
        ' test read the close series instead of lows and highs.
        If bCloseThruStop Then
            afHigh = oDP.ArrClose
            afLow = oDP.ArrClose
        Else
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
        End If

        tExitInfo.bActive = True

        ' ********************************************************
        ' Loop thru the history and check the stop values
        ' ********************************************************
        tExitInfo.fCurrentLossLevel = GetStop(oDP, bLong, lEntryRec)

        ' ********************************************************
        ' Initialize the next stop
        ' ********************************************************
        tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

        Dim x As Integer
        ' Each loop runs from the entry to the bar already in tExitInfo.nExitBar, which is the
        ' upper bound on input and is replaced only on a hit. The level tested on bar x is the one
        ' computed on the previous pass, so a change takes effect one bar late. With entry 10,
        ' bars 10 and 11 are both tested against GetStop(10), and bar 12 against GetStop(11).
        If bLong Then
            For x = lEntryRec To tExitInfo.nExitBar

                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                ' A long exits when the low, or the close, touches or falls through the level; the
                ' exit bar and the trailing-pivot signal code go back through tExitInfo.
                If afLow(x) <= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = x
                    tExitInfo.nSigExit = enuStops.enuStopTrailPivot
                    Exit Sub
                End If
                ' GetStop(x) scans bar x - 1 and earlier, so the level used on bar x + 1 never
                ' depends on bars x or x + 1.
                tExitInfo.fNextLossLevel = GetStop(oDP, bLong, x)
            Next

        Else
            ' Shorts mirror the long loop. When no bar hits, nExitBar keeps its passed-in value,
            ' fCurrentLossLevel holds the level tested on that last bar and fNextLossLevel holds
            ' the level for the bar after it.
            For x = lEntryRec To tExitInfo.nExitBar

                tExitInfo.fCurrentLossLevel = tExitInfo.fNextLossLevel

                ' For shorts, a high at or above the level exits. A level of 0 means no box yet.
                If tExitInfo.fCurrentLossLevel > 0 AndAlso afHigh(x) >= tExitInfo.fCurrentLossLevel Then
                    tExitInfo.nExitBar = x
                    tExitInfo.nSigExit = enuStops.enuStopTrailPivot
                    Exit Sub
                End If

                tExitInfo.fNextLossLevel = GetStop(oDP, bLong, x)
            Next
        End If

    End Sub

    ' ******************************************************************
    ' Plot
    ' ******************************************************************
    ''' <include path='docs/CStopBase.xml' path="//MyMember[@name='Plot']"/>
    Public Overrides Sub Plot( _
            ByVal oDP As CNSDPBase, _
            ByVal oSignals As CSignalsBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotBase, _
            ByVal anLongAdvisor() As Int16, _
            ByVal anShortAdvisor() As Int16)

        ' lNextRec is filled by each GetNextTrade call and passed back as the start of the next
        ' search; lCount is only carried from call to call here.
        Dim lNextRec As Integer
        Dim lCount As Integer
        ' ********************************************************
        ' Validate the datapoints
        ' ********************************************************
        If oDP.NumRec <= 0 Then
            Exit Sub
        End If

        ' ********************************************************
        ' Recalc the stop for each entry/exit combination
        ' ********************************************************
        Dim bFound As Boolean
        Dim bLong As Boolean
        Dim lEntry As Integer
        Dim lExit As Integer

        ' Used for plotting STOPs
        Dim fPrevStopValue As Single
        Dim fStopValue As Single
        Dim lPrevPlotBar As Integer

        ' Searching from record 0 walks the trades in order; each call yields the entry bar, exit
        ' bar and direction of one trade.
        bFound = oSignals.GetNextTrade(0, lEntry, lExit, lNextRec, lCount, 0, bLong)

        Dim x As Integer

        Do While bFound
            ' A trade with an entry at bar 0 or below is not drawn, but the search still moves on
            ' past it.
            If lEntry > 0 Then
                ' ****************************************************
                ' Get the current fStopValue
                ' ****************************************************
                fStopValue = GetStop(oDP, bLong, lEntry)

                ' ****************************************************
                ' Connect the first fStopValue 
                ' ****************************************************
                lPrevPlotBar = lEntry

                ' ****************************************************
                ' Plot out the stop
                ' ****************************************************
                For x = lEntry To lExit

                    ' ************************************************
                    ' Set the current stops
                    ' ************************************************
                    fPrevStopValue = fStopValue
                    ' On the first pass x equals lEntry, so both values are GetStop(lEntry) and
                    ' nothing is drawn. lPrevPlotBar marks where the current flat segment began.
                    fStopValue = GetStop(oDP, bLong, x)

                    ' ************************************************
                    ' See if the stop has changed
                    ' ************************************************
                    If (fPrevStopValue <> fStopValue) Then

                        ' ********************************************
                        ' The stop changed do the plot it there was a
                        ' change
                        ' ********************************************
                        If (x <> lExit) Then

                            ' ****************************************
                            ' Plot the current fStopValue
                            ' ****************************************
                            oPlot.PlotPriceLine( _
                                lPrevPlotBar, fPrevStopValue, x, fPrevStopValue, _
                                manLineColor(0), manLineStyle(0), manLineWidth(0))

                            ' ****************************************
                            ' Plot the Stop Line
                            ' ****************************************
                            oPlot.PlotPriceLine( _
                                x, fPrevStopValue, x, fStopValue, _
                                manLineColor(1), manLineStyle(1), manLineWidth(1))

                            ' The next flat segment starts at the bar where the level stepped.
                            lPrevPlotBar = x
                            fPrevStopValue = fStopValue

                        Else

                            ' ****************************************
                            ' Plot the current stop
                            ' ****************************************
                            If lEntry <> x - 1 Then
                                ' A step on the exit bar is drawn one bar early: the old level
                                ' runs to x - 1, a vertical joins it to the new level there, and
                                ' the new level runs from x - 1 to x. The first two lines are
                                ' skipped when the entry is the bar just before the exit, leaving
                                ' only that last flat piece.
                                oPlot.PlotPriceLine( _
                                    lPrevPlotBar, _
                                    fPrevStopValue, _
                                    x - 1, _
                                    fPrevStopValue, _
                                    manLineColor(0), _
                                    manLineStyle(0), _
                                    manLineWidth(0))

                                oPlot.PlotPriceLine( _
                                    x - 1, _
                                    fPrevStopValue, _
                                    x - 1, _
                                    fStopValue, _
                                    manLineColor(1), _
                                    manLineStyle(1), _
                                    manLineWidth(1))
                            End If

                            ' ****************************************
                            ' Plot the Stop Line
                            ' ****************************************
                            oPlot.PlotPriceLine( _
                                x - 1, _
                                fStopValue, _
                                x, _
                                fStopValue, _
                                manLineColor(0), _
                                manLineStyle(0), _
                                manLineWidth(0))
                        End If

                    End If
                Next

                ' ****************************************************
                ' Plot the exit
                ' ****************************************************
                If fPrevStopValue = fStopValue Then
                    ' The closing flat segment from lPrevPlotBar to the exit is drawn only when
                    ' the exit bar kept the level; a step on the exit bar was already drawn inside
                    ' the loop.
                    oPlot.PlotPriceLine(
                        lPrevPlotBar, fStopValue, lExit, fStopValue, _
                        manLineColor(0), manLineStyle(0), manLineWidth(0))

                End If


            End If

            ' ****************************************************
            ' Get the next entry/exit
            ' ****************************************************
            bFound = oSignals.GetNextTrade(lNextRec, lEntry, lExit, lNextRec, lCount, 0, bLong)
        Loop

    End Sub

    ' ***************************************************************************
    ' CalculateParam - 
    ' ***************************************************************************
    ''' <include path='docs/CStopBase.xml' path="//MyMember[@name='CalculateParam']"/>
    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, _
            ByRef fStopLevel As Single, _
            ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal lEntryRec As Integer, _
            ByVal lEndRec As Integer, _
            ByVal bLong As Boolean)

        ' Reverses GetStop: from the level in fStopLevel it finds the offset that would produce it
        ' and stores it in mafParamValue(0). For a long with box top 110 and bottom 100, a level
        ' of 103 gives 100 * (103 - 100) / 10 = 30. For a short, a level of 107 gives 100 * (110 -
        ' 107) / 10 = 30.
        Dim lZigZag() As Integer
        Dim fWidth As Single
        Dim x As Integer

        ' ***************************************************************************
        ' Request new data for indicators if the symbol changed
        ' ***************************************************************************
        If ((StrComp(msSymbol, oDP.Symbol) <> 0) Or (mafTops.Length - 1 < lEntryRec)) Then
            ' Rebuilds the cached boxes over all records when the symbol differs or the arrays do
            ' not reach lEntryRec. msSymbol changes only after a successful rebuild, so a failure
            ' is retried on the next call and leaves the parameter unchanged.
            If Not indDarvas(oDP, 0, oDP.NumRec, True, True, 3, mafTops, mafBottoms, lZigZag, mabCompleteBox) Then Exit Sub
            msSymbol = oDP.Symbol
        End If

        ' ***************************************************************************
        ' Make sure we have actual values for the retained arrays
        ' ***************************************************************************
        If mafTops.Length - 1 >= lEndRec Then

            ' ***************************************************************************
            ' If last Bar_DBCstop.Bottom is > = Bar_DBCstop then initial stop is last Bar_DBCstop.Bottom else it is last
            ' Bar_DBCstop.Top
            ' ***************************************************************************
            For x = lEndRec To 0 Step -1
                ' Scans back from lEndRec itself, where GetStop starts one bar earlier, and uses
                ' the latest complete box whose bar closed above its top or below its bottom. If
                ' none qualifies, the parameter keeps its old value.
                If mabCompleteBox(x) Then
                    fWidth = mafTops(x) - mafBottoms(x)

                    If bLong Then
                        If oDP.Close(x) > mafTops(x) Or oDP.Close(x) < mafBottoms(x) Then
                            mafParamValue(0) = 100 * (fStopLevel - mafBottoms(x)) / (fWidth)
                            Exit For
                        End If
                    Else
                        If oDP.Close(x) > mafTops(x) Or oDP.Close(x) < mafBottoms(x) Then
                            mafParamValue(0) = 100 * (mafTops(x) - fStopLevel) / (fWidth)
                            Exit For
                        End If
                    End If
                End If
            Next
        Else
            ' Arrays that still do not reach lEndRec after the rebuild leave the parameter
            ' unchanged.
            Exit Sub
        End If

    End Sub

#Region "Private Properties"

    '**************************************************************
    ' True if the parameter provided has the ability to be adjusted
    '**************************************************************
    Public Overloads Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Int32) As Boolean
        Get
            ' Only the offset, parameter 0, may be adjusted; every other index reports False.
            If nParamIndex = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns the Darvas box stop level at the given bar number
    ''' </summary>
    Private Function GetStop(ByVal oDP As INSDP, ByVal bLong As Boolean, ByVal lEntryRec As Integer) As Single
        ' Returns 0 when indDarvas fails, when the arrays do not reach lEntryRec, or when no
        ' earlier bar has a complete box closed outside it, because retval is not assigned on
        ' those paths. The short branch of CalculateExit skips a level of 0.
        Dim lZigZag() As Integer
        Dim fWidth As Single
        Dim x As Integer
        Dim retval As Single

        ' ***************************************************************************
        ' Request new data for indicators if the symbol changed
        ' ***************************************************************************
        If (StrComp(msSymbol, oDP.Symbol) <> 0) Or (mafTops.Length - 1 < lEntryRec) Then
            ' Same cache rule as in CalculateParam; both methods read and refill the same arrays.
            If Not indDarvas(oDP, 0, oDP.NumRec, True, True, 3, mafTops, mafBottoms, lZigZag, mabCompleteBox) Then Exit Function
            msSymbol = oDP.Symbol
        End If

        ' ***************************************************************************
        ' Make sure we have actual values for the retained arrays
        ' ***************************************************************************
        If mafTops.Length - 1 >= lEntryRec Then

            ' ***************************************************************************
            ' If last Bar_DBCstop.Bottom is > = Bar_DBCstop then initial stop is last Bar_DBCstop.Bottom else it is last
            ' Bar_DBCstop.Top
            ' ***************************************************************************
            For x = lEntryRec - 1 To 0 Step -1
                ' Starting at lEntryRec - 1 keeps the requested bar out of its own level;
                ' searching backwards, the first match, the latest qualifying box, wins.
                fWidth = mafTops(x) - mafBottoms(x)

                If bLong Then
                    If mabCompleteBox(x) Then
                        If oDP.Close(x) > mafTops(x) Or oDP.Close(x) < mafBottoms(x) Then
                            ' The long level rises from the bottom by the offset share of the
                            ' height: top 110, bottom 100 and offset 20 give 100 + 10 * 0.2 = 102.
                            ' The result is then passed to RoundLevel with the tick size.
                            retval = mafBottoms(x) + (fWidth * (mafParamValue(0) / 100))
                            retval = CStopBase.RoundLevel(retval, oDP.TickSize)
                            Exit For
                        End If
                    End If
                Else
                    If mabCompleteBox(x) Then
                        If oDP.Close(x) > mafTops(x) Or oDP.Close(x) < mafBottoms(x) Then

                            ' The short level falls from the top by the same share: top 110,
                            ' bottom 100 and offset 20 give 110 - 2 = 108, which likewise goes
                            ' through RoundLevel.
                            retval = mafTops(x) - (fWidth * (mafParamValue(0) / 100))
                            retval = CStopBase.RoundLevel(retval, oDP.TickSize)
                            Exit For
                        End If

                    End If

                End If
            Next
        Else
            Exit Function
        End If
        Return retval
    End Function

#End Region

    
End Class
