Imports EldeLin

''' <summary>
''' Draws vertical separators that split each session into equal bar counts, and numbers each bar by
''' its section.
''' </summary>
Public Class indTimeAxis : Inherits CIndicatorBase

    Sub New()

        Dim strDescription As String = "Divides each trading session up in to an equal number of sections"
        'Put a description of the indicator in between the quotes above
        '(this will appear in the indicator help screen)

        Dim astrLineNames(0) As String

        With Me
            'Initialize Indicator
            .InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
            ' ============ Put Label name in here ============
            .InitializeDescription("Time Axis", "Time Axis", strDescription)


            'Setup Line Arrays
            'First the Name which will appear on the screen - NO SPACES PLEASE
            ' ============ Put Line Names in here ============
            astrLineNames(0) = "Seperator"

            Dim anLColor(0) As System.Drawing.Color

            ' ============ Put DEFAULT line colors in here ============
            anLColor(0) = System.Drawing.Color.Blue


            Dim anLStyle(0) As enuLineStyle

            ' ============ Put DEFAULT line styles in here ============
            anLStyle(0) = enuLineStyle.enuLineStyleSolid

            Dim anLWidth(0) As Short

            ' ============ Put DEFAULT line width in here ============
            anLWidth(0) = 1


            'Set the Display Variables
            .InitializeDisplaySettings(1, astrLineNames, anLColor, anLStyle, anLWidth)

            'Setup Parameter Arrays
            ' ============ Put Label Names in here ============
            Dim astrParamLabels(1) As String
            astrParamLabels(0) = "Number of Divisions"
            astrParamLabels(1) = "Show Current Only"

            ' ============ Put Entry Filter Defaults Names in here ============
            Dim aEntryFiltDefaults(1) As enuParamType
            aEntryFiltDefaults(0) = enuParamType.enuParamTypeInteger
            aEntryFiltDefaults(1) = enuParamType.enuParamTypeBoolean

            ' ============ Put Parameter Default Value in here ============
            Dim afParamDefault(1) As Single
            afParamDefault(0) = 8
            afParamDefault(1) = -1

            'Initialize Parameters
            .InitializeParameters(2, astrParamLabels, aEntryFiltDefaults, afParamDefault)

            Dim afParamIncrement(1) As Single
            Dim afParamMaximum(1) As Single
            Dim afParamMinimum(1) As Single


            ' ============ Put Parameter Increment Amount in here ============
            afParamIncrement(0) = 1
            afParamIncrement(1) = 1

            ' ============ Put Parameter Maximum Amount in here ============
            afParamMaximum(0) = 10
            afParamMaximum(1) = 0

            ' ============ Put Parameter Minimum Amount in here ============
            afParamMinimum(0) = 2
            afParamMinimum(1) = -1
            .InitializeParameterDisplaySettings(afParamMinimum, afParamMaximum)

            'Defaults for Optimization
            Dim abParamOptUse(1) As Boolean
            ' ============ Put Parameter Optimization Defaults in here ============
            abParamOptUse(0) = False
            abParamOptUse(1) = False

            'Call the InitializeOptimization with the variables created above.
            .InitializeOptimization(afParamMinimum, afParamMaximum, afParamIncrement, abParamOptUse)

        End With

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' Only the lower bound is checked. The maximum of 10 appears only in the display and
        ' optimization ranges.
        If Me.ParameterValue(0) < 2 Then
            sErrorDescription = "Number of Divisions must be greater than or equal to 2"
            Return False
        Else
            Return True
        End If
    End Function
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)


        If oDP.Periodicity <> enuPeriodicity.enuPeriodMinutes Then Return
        If oDP.NumRec = 0 Then Return
        'No need to plot unless within a session but the indicator should still be used for signal generation
        If Not oDP.Period.TimeBased Then Return

        Dim nSessionOpenBar As Integer
        Dim nSessionEndBar As Integer

        ' Shared previous-open field, reset before each pass of session searches.
        SessionInfo.mnPrevOpenBar = -1

        ' When -1 (on), starts from the latest session instead of bar 0.
        If Me.ParameterValue(1) = -1 Then
            nSessionOpenBar = SessionInfo.FindLastOpen(oDP, oDP.NumRec)
        Else
            nSessionOpenBar = SessionInfo.FindSessionOpen(oDP, 0)
        End If

        Dim dtClose As Date
        Dim nTBDiv, nClosingNumTBDiv As Integer


        Dim j As Integer



        Do While (nSessionOpenBar < oDP.NumRec)
            nSessionEndBar = SessionInfo.FindSessionEnd(oDP, nSessionOpenBar)

            ' get open and close for the session
            dtClose = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(oDP.Date(nSessionOpenBar))
            ' The bar count comes from the trade period between the open and its close date, not
            ' from nSessionEndBar.
            nClosingNumTBDiv = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NumTradeBarsBetween(oDP.Date(nSessionOpenBar), dtClose)

            ' calculate the number of trade bar divisions for the day in question
            nTBDiv = CInt(Int(nClosingNumTBDiv / Me.ParameterValue(0)))

            ' A session needs at least one bar per division. With 8 divisions, a 60-bar session
            ' gets a separator every 7 bars.
            If (nTBDiv > 0) And (Me.ParameterValue(0) <= nClosingNumTBDiv) Then

                j = nSessionOpenBar

                Do While (j <= nSessionEndBar)
                    ' Vertical line at bar j from price 0 to 1,000,000. Prices above that range
                    ' sit over the line's top.
                    oPlot.PlotPriceLine(j, 0, j, 1000000, Me.manLineColor(0), Me.LineStyle(0), Me.LineWidth(0))

                    j = j + nTBDiv
                Loop


            End If

            ' Prepare For Next Loop
            nSessionOpenBar = nSessionEndBar + 1

        Loop

    End Sub

    ''' <summary>
    ''' Returns each bar's section number, counting up from 1 within a session. Bars without
    ''' sections stay 0.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
    ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' Returns before the ReDim, so for non-intraday data the arrays come back as they were
        ' passed in.
        If oDP.Periodicity <> enuPeriodicity.enuPeriodMinutes Then Return False

        'For each record in the NSDP object, assign a value to the 
        'afIndicatorData array corresponding to the record number.  
        ReDim afLongIndicator(oDP.NumRec - 1)
        ReDim afShortIndicator(oDP.NumRec - 1)
        bSeperateArrays = False


        If oDP.NumRec = 0 Then Return False     'Nothing to calculate

        'Can only calculate in a session
        If Not oDP.Period.TimeBased Then Return False

        Dim nSessionOpenBar As Integer
        Dim nSessionEndBar As Integer
        SessionInfo.mnPrevOpenBar = -1

        If Me.ParameterValue(1) = -1 Then
            nSessionOpenBar = SessionInfo.FindLastOpen(oDP, oDP.NumRec)
        Else
            nSessionOpenBar = SessionInfo.FindSessionOpen(oDP, 0)
        End If

        Dim dtClose As Date
        Dim nTBDiv, nClosingNumTBDiv As Integer

        Dim i, j, iDiv As Integer


        ' loops through each session
        Do While (nSessionOpenBar < oDP.NumRec)

            nSessionEndBar = SessionInfo.FindSessionEnd(oDP, nSessionOpenBar)

            ' get open and close for the session
            dtClose = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).MakeCloseDate(oDP.Date(nSessionOpenBar))
            nClosingNumTBDiv = oDP.TradePeriod(oDP.Periodicity, oDP.Compression).NumTradeBarsBetween(oDP.Date(nSessionOpenBar), dtClose)

            ' calculate the number of trade bar divisions for the day in question
            nTBDiv = CInt(Int(nClosingNumTBDiv / Me.ParameterValue(0)))

            If (nTBDiv > 0) And (Me.ParameterValue(0) <= nClosingNumTBDiv) Then

                j = nSessionOpenBar

                Do While (j <= nSessionEndBar)

                    ' iDiv starts at the Integer default of 0 and is reset after each session, so
                    ' numbering restarts at 1.
                    iDiv = iDiv + 1

                    ' The inclusive bound writes nTBDiv + 1 bars, and the next section overwrites
                    ' the shared boundary bar. For example, with 9 bars per section, bar open + 9
                    ' ends up as 2.
                    For i = j To j + nTBDiv
                        ' The last section can reach past the final record. This check keeps
                        ' writes inside the arrays.
                        If i < oDP.NumRec Then
                            afLongIndicator(i) = iDiv
                            afShortIndicator(i) = iDiv
                        End If
                    Next

                    j = j + nTBDiv

                Loop

            End If

            iDiv = 0

            ' next
            nSessionOpenBar = nSessionEndBar + 1

        Loop

        Return True

    End Function


End Class
