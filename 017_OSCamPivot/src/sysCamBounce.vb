Imports EldeLin
''' <summary>
''' Exit-signal system. Within each session it adds ExitShort when the high falls back under H3 or
''' H4, and ExitLong when the low rises back over L3 or L4. It has no parameters, and its four plot
''' lines are L3, L4, H3 and H4 in that order.
''' </summary>
Public Class sysCamBounce : Inherits CSystemBase

    Sub New()

        ' 1. DESCRIBE SYSTEM
        ' alter these values to your liking
        Dim strDescription As String = "Using the CamPivots levels this system will fire signals " + _
                                       "when the high/low crosses the third or fourth support/resistance level " + _
                                       "and retraces back the next day."
        'Put a description of the system in between the quotes above
        '(this will appear in the system-indicator help screen)
        ' -------------------------------------------------------

        ' 2. DIMENSION PLOT LINES
        ' alter these values to change line labeling (note: size of arrays set line count! -- 4 lines here)
        Dim astrLineNames(3) As String
        'Put the descriptions of the lines which will appear on plot screen
        astrLineNames(0) = "Support 1"
        astrLineNames(1) = "Support 2"
        astrLineNames(2) = "Resistance 1 "
        astrLineNames(3) = "Resistance 2"
        ' -------------------------------------------------------

        ' 3. SET DEFAULT PLOTTING COLOR/STYLE/WIDTH
        ' alter these values to change color of plot lines
        Dim anLColor(3) As System.Drawing.Color
        'Put the default Colors the lines should be plotted in
        anLColor(0) = System.Drawing.Color.Green
        anLColor(1) = System.Drawing.Color.Green
        anLColor(2) = System.Drawing.Color.Red
        anLColor(3) = System.Drawing.Color.Red

        ' alter these values to change style of plot lines
        Dim anLStyle(3) As enuLineStyle
        'Put the default style the lines should be plotted in
        anLStyle(0) = enuLineStyle.enuLineStyleSolid
        anLStyle(1) = enuLineStyle.enuLineStyleSolid
        anLStyle(2) = enuLineStyle.enuLineStyleSolid
        anLStyle(3) = enuLineStyle.enuLineStyleSolid

        ' alter these values to change width of plot lines
        Dim anLWidth(3) As Short
        'Put the default width the lines should be plotted in
        anLWidth(0) = 1
        anLWidth(1) = 1
        anLWidth(2) = 1
        anLWidth(3) = 1
        ' -------------------------------------------------------

        ' 4. SET PARAMETER COUNT/LABELS/RANGES
        ' alter these values to change parameter number and labeling
        Dim astrParamLabels(-1) As String
        'Put the labels of the parameters here

        Dim aenuParamTypes(-1) As enuParamType
        'Put the parameter types here 

        Dim afDefault(-1) As Single
        'Put the parameter default values here

        ' alter these values to change parameter ranges for optimization (Note: type above must be type range)
        Dim afMinimum(-1) As Single
        'Put the parameter range minimum here 

        Dim afMaximum(-1) As Single
        'Put the parameter range maximum here

        Dim afIncrement(-1) As Single
        'Put the parameter range step size here 

        Dim abOptUse(0) As Boolean
        'Put the default state for optimization usage here (True or False)
        abOptUse(0) = False

        ' 5. FINALIZE SYSTEM
        ' this puts all of the above information into the system
        With Me

            'Initialize system values
            .InitializeSystem(enuSystemClass.enuSystemClassPattern)
            .InitializeDescription("CamPivot Bounce", "Cam-Bounce", strDescription)

            'Initialize plot values
            .InitializeDisplaySettings(4, astrLineNames, anLColor, anLStyle, anLWidth)

            'Initialize optimization parameter settings
            .InitializeParameters(0, astrParamLabels, aenuParamTypes, afDefault)

            'Initialize parameter display settings
            .InitializeParameterDisplaySettings(afMinimum, afMaximum)

            'Initialize optimization variables
            .InitializeOptimization(afMinimum, afMaximum, afIncrement, abOptUse)
        End With
        ' -------------------------------------------------------

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        ' Covers the whole series with plotting on, so oPlot must be set here.
        Call RunSignals(0, oDP.NumRec, oDP, oSignals, oIndicators, oPlot, True, Me.manLineColor, Me.manLineStyle, Me.manLineWidth)

    End Sub

    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        ' No plot object is passed. bPlot False keeps oPlot and the plot arrays untouched in this
        ' run.
        Call RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False, Me.manLineColor, Me.manLineStyle, Me.manLineWidth)

    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return 500
    End Function

    ''' <summary>
    ''' Shared method; colors, styles and widths come in from the instance. oPlot may be Nothing
    ''' only when bPlot is False.
    ''' </summary>
    Private Shared Sub RunSignals( _
                        ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                        ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
                        ByVal oPlot As CSystemPlotBase, _
                        ByVal bPlot As Boolean, ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, _
                        ByVal anWidth() As Short)

        ' prevents from being run on daily data
        If oDP.Periodicity = enuPeriodicity.enuPeriodDaily Then Return

        ' Declare variables
        Dim nLineNum As Integer
        Dim fH3, fH4, fL3, fL4 As Single
        Dim afRecNum As Single(,)
        Dim afLineValue As Single(,)
        Dim anPointer As Integer()
        Dim anNumPoints As Integer()
        Dim asPointer As Short()
        Dim anRecColor As Integer()
        Dim anRecLineStyle As enuLineStyle()
        Dim anRecLineWidth As Short()
        Dim j As Integer
        Dim nLastOpenBar As Integer
        Dim nLastCloseBar As Integer

        ' preps line plot arrays
        If bPlot = True Then
            ' Room for four segments per bar, one per line of each session. The arrays stay
            ' Nothing when not plotting.
            ReDim afRecNum(4 * oDP.NumRec, 1)
            ReDim afLineValue(4 * oDP.NumRec, 1)
            ReDim anPointer(4 * oDP.NumRec)
            ReDim anNumPoints(4 * oDP.NumRec)
            ReDim asPointer(4 * oDP.NumRec)
            ReDim anRecColor(4 * oDP.NumRec)
            ReDim anRecLineStyle(4 * oDP.NumRec)
            ReDim anRecLineWidth(4 * oDP.NumRec)

        End If

        ' gets line plot count
        nLineNum = 0


        ' nothing to calculate
        If oDP.NumRec = 0 Then Return

        ' prevents from being run on non-intraday data
        If Not oDP.Period.TimeBased Then Return

        ' initializes open bar variable
        SessionInfo.mnPrevOpenBar = -1

        ' get starting bar
        nLastOpenBar = SessionInfo.FindLastOpen(oDP, nStartRec)
        ' Bar 0 from FindLastOpen is not used as the start; FindSessionOpen from nStartRec decides
        ' instead.
        If nLastOpenBar = 0 Then nLastOpenBar = SessionInfo.FindSessionOpen(oDP, nStartRec)

        Do

            ' get open and close for the session
            nLastCloseBar = SessionInfo.FindSessionEnd(oDP, nLastOpenBar)


            ' get high, low, and close for the session
            Dim fClose, fHigh, fLow As Single

            If (SessionInfo.GetRange(oDP, nLastOpenBar, fClose, fHigh, fLow)) Then

                ' get pivot value based on the range for this session
                Call Levels.CamarillaLevels(fClose, fHigh, fLow, fH3, fH4, fL3, fL4)

                If bPlot = True Then

                    ' ---------------- Support lines
                    afRecNum(nLineNum, 0) = nLastOpenBar
                    afRecNum(nLineNum, 1) = nLastCloseBar
                    afLineValue(nLineNum, 0) = fL3
                    afLineValue(nLineNum, 1) = fL3
                    anPointer(nLineNum) = 0
                    anNumPoints(nLineNum) = 2
                    asPointer(nLineNum) = nLineNum
                    anRecColor(nLineNum) = anColor(0)
                    anRecLineStyle(nLineNum) = anStyle(0)
                    anRecLineWidth(nLineNum) = anWidth(0)
                    nLineNum = nLineNum + 1

                    afRecNum(nLineNum, 0) = nLastOpenBar
                    afRecNum(nLineNum, 1) = nLastCloseBar
                    afLineValue(nLineNum, 0) = fL4
                    afLineValue(nLineNum, 1) = fL4
                    anPointer(nLineNum) = 0
                    anNumPoints(nLineNum) = 2
                    asPointer(nLineNum) = nLineNum
                    anRecColor(nLineNum) = anColor(1)
                    anRecLineStyle(nLineNum) = anStyle(1)
                    anRecLineWidth(nLineNum) = anWidth(1)
                    nLineNum = nLineNum + 1

                    ' ---------------- Resistance lines
                    afRecNum(nLineNum, 0) = nLastOpenBar
                    afRecNum(nLineNum, 1) = nLastCloseBar
                    afLineValue(nLineNum, 0) = fH3
                    afLineValue(nLineNum, 1) = fH3
                    anPointer(nLineNum) = 0
                    anNumPoints(nLineNum) = 2
                    asPointer(nLineNum) = nLineNum
                    anRecColor(nLineNum) = anColor(2)
                    anRecLineStyle(nLineNum) = anStyle(2)
                    anRecLineWidth(nLineNum) = anWidth(2)
                    nLineNum = nLineNum + 1

                    afRecNum(nLineNum, 0) = nLastOpenBar
                    afRecNum(nLineNum, 1) = nLastCloseBar
                    afLineValue(nLineNum, 0) = fH4
                    afLineValue(nLineNum, 1) = fH4
                    anPointer(nLineNum) = 0
                    anNumPoints(nLineNum) = 2
                    asPointer(nLineNum) = nLineNum
                    anRecColor(nLineNum) = anColor(3)
                    anRecLineStyle(nLineNum) = anStyle(3)
                    anRecLineWidth(nLineNum) = anWidth(3)
                    nLineNum = nLineNum + 1
                End If

                ' The clamp comes after plotting, so signals go only to bars in
                ' nStartRec..nEndRec. Clamping the close to nEndRec also ends the loop, since the
                ' next open becomes nEndRec + 1.
                If nLastOpenBar < nStartRec Then nLastOpenBar = nStartRec
                If nLastCloseBar > nEndRec Then nLastCloseBar = nEndRec


                ' Starts one bar in because each test compares with j - 1, so a session's first
                ' bar is never compared with the prior session.
                For j = nLastOpenBar + 1 To nLastCloseBar

                    ' check for the high falling back below a resistance level
                    If ((oDP.High(j - 1) >= fH3) And (oDP.High(j) < fH3)) Then
                        oSignals.AddSignal(enuSignals.enuSignalsExit, j)
                    ElseIf ((oDP.High(j - 1) >= fH4) And (oDP.High(j) < fH4)) Then
                        oSignals.AddSignal(enuSignals.enuSignalsExit, j)

                        ' check for the low rising back above a support level
                    ElseIf ((oDP.Low(j - 1) <= fL3) And (oDP.Low(j) > fL3)) Then
                        oSignals.AddSignal(enuSignals.enuSignalsExit, j)
                    ElseIf ((oDP.Low(j - 1) <= fL4) And (oDP.Low(j) > fL4)) Then
                        oSignals.AddSignal(enuSignals.enuSignalsExit, j)

                    End If

                Next
            End If


            SessionInfo.mnPrevOpenBar = nLastOpenBar

            ' next
            nLastOpenBar = nLastCloseBar + 1

        Loop While (nLastOpenBar < nEndRec)

        If (bPlot = True) Then

            ' Only the first nLineNum segments are drawn.
            oPlot.PlotPriceMultiPolyLine(afRecNum, afLineValue, anPointer, anNumPoints, asPointer, nLineNum, _
                anRecColor, anRecLineStyle, anRecLineWidth)
        End If


    End Sub

End Class
