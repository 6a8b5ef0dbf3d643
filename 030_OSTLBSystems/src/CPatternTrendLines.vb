' Finds trendlines drawn through pivot highs and lows of price data, or of a single indicator
' series, then records them as formed, forming or expired patterns and draws them. Every public
' entry point creates empty sorted lists and calls RunPatterns, which works as follows. It copies
' the parameters into the m-prefixed fields, builds the trendline data, and optionally reloads
' earlier results. Then, for each pivot term enabled in the term bitmask, it re-extends reloaded
' forming lines and searches for new ones. Accepted lines pass through ExtendLine into
' DumpPattern, which packs the line's positions into a CBlob bit string, filters the line and
' stores it under its start, end and type key. The plot methods decode those blobs and redraw the
' lines with DrawPatternLines.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports EldeLin
Public Class CPatternTrendlines
    Inherits CPatternBase

    ''' <summary>
    ''' Serves two purposes: entry points return Nothing for data with 4 or fewer records, and
    ''' DrawPatternLines uses it as the display band index of "Forming Line".
    ''' </summary>
    Const nFORMINGLINE = 4
    ''' <summary>
    ''' Display band index of "Band", used for both ATR band lines.
    ''' </summary>
    Const nATRBAND = 5
    Const dLSFITR = 0.98
    Const nEXTENSION = 2
    ''' <summary>
    ''' A break found more than this many bars before the pivot where a new line was found causes
    ''' the line to be dropped in FindNewPatterns.
    ''' </summary>
    Const nMAX_ALLOWABLE_BREAK_BEFORE_FOUND = 3

    ''' <summary>
    ''' The names become the measurement labels, and the order matches the fValues slots that
    ''' DumpPattern fills: 0 pivot term, 1 break type (1 for a break, -1 for a reversal), 2 slope in
    ''' degrees, 3 length, 4 correlation, 5 pivot count.
    ''' </summary>
    Enum enuMEAS
        Pivot_Term
        Break_Type
        Slope
        Length
        Correlation_Coef
        Num_Pivots

        enuNumMeasurements
    End Enum

    ''' <summary>
    ''' Indexes mafParamValue and every 15-entry parallel array built in the constructor; adding a
    ''' member means adding an entry at the same position in each of those arrays.
    ''' </summary>
    Enum enuPARMS
        enuParmPivotTerm
        enuParmFindReversals
        enuParmMinPoints
        enuParmMinLength
        enuParmMaxLength
        enuParmMinDistPnts
        enuParmMaxDistPnts
        enuParmMinAngle
        enuParmMaxAngle
        enuParmMethod
        enuParmDrawATRBand
        enuParmATRMultiplier
        enuParmDistanceLimit
        enuParmR2
        enuParmPatterns

        enuNumParameters
    End Enum

    ''' <summary>
    ''' Values match the METHOD list; any value other than 1 is passed unchanged to InitMinMaxData
    ''' and MMPivot.
    ''' </summary>
    Enum enuMethod
        enuMethodSearchForLines = 1
        enuMethodUseMediumMinMax = 2
        enuMethodUseLongMinMax = 3
    End Enum

    ''' <summary>
    ''' These values seed afDEFAULT only; RunPatterns overwrites all of them from mafParamValue
    ''' before any search, and the helpers read them as shared state from then on.
    ''' </summary>
    Private mnPivotTerm As CTrendline.enuPivotTerms = CTrendline.enuPivotTerms.nAll
    Private mnFindReversals As CTrendline.enuExtendStop = CTrendline.enuExtendStop.StopAtBreakOrBounce
    Private mnMinPoints As Integer = 2
    Private mbDrawATRBand As Boolean = False
    Private mnMethod As enuMethod = enuMethod.enuMethodSearchForLines
    Private mfDistanceLimit As Single = 5
    Private mfLSFitR2 As Single = 0.98
    Private mfATRMultiplier As Single = 1

    Private mnPatternsToReturn As modCommonPattern.enuPatterns = modCommonPattern.enuPatterns.enuPatternsReturnAll

    ''' <summary>
    ''' One flag per parameter in enuPARMS order; because it is public, changes from outside alter
    ''' both NumUserParms and ParameterEditable.
    ''' </summary>
    Public mabParmIsEditable() As Boolean
    Private mnNumUserEditable As Integer

    ''' <summary>
    ''' True because RunPatterns can take earlier results and rebuild them through RebuildPatterns
    ''' instead of always starting from empty lists.
    ''' </summary>
    Public Overrides ReadOnly Property UsesPriorResults() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Values mirror the asPATTERNTOPLOT list entries -1, 0 and 1.
    ''' </summary>
    Enum enuPatterns
        enuPatternsFormedOnly = -1
        enuPatternsReturnAll
        enuPatternsFormedAndFormingOnly
    End Enum

    Public ReadOnly Property NumUserParms() As Integer
        Get
            Dim nCtr As Integer
            Dim nIndex As Integer

            nCtr = 0
            ' With the constructor's array this counts 10: every parameter except Method, ATR
            ' Multiplier, Distance Limit, Correlation Coefficient and Patterns to Return.
            For nIndex = 0 To UBound(mabParmIsEditable)
                If mabParmIsEditable(nIndex) Then nCtr += 1
            Next

            Return nCtr
        End Get
    End Property

    Default Public Overrides ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean
        Get
            ' An index outside the array yields False instead of raising an exception.
            If nIndex < 0 Or nIndex >= mabParmIsEditable.Length Then Return False

            Return mabParmIsEditable(nIndex)
        End Get
    End Property

    Public Sub New()
        Dim asMeasurementNames() As String
        Dim nIndex As Integer
        Dim nNumBreakStrengths As Integer

        ' GetNames also returns the enuNumMeasurements counter as the last name; the ReDim keeps
        ' only the six real measurement names.
        asMeasurementNames = [Enum].GetNames(GetType(enuMEAS))
        ReDim Preserve asMeasurementNames(enuMEAS.enuNumMeasurements - 1)

        ' The fixed bound 5 must follow the six measurements; for example "Correlation_Coef"
        ' becomes "Correlation Coef".
        For nIndex = 0 To 5
            asMeasurementNames(nIndex) = asMeasurementNames(nIndex).Replace("_", " ")
        Next nIndex

        ' Each display list is paired with a value array of the same length, and the number in
        ' each label equals its value. The search values form a bitmask of pivot terms, for
        ' example 3 meaning Short and Medium.
        Dim asSEARCHDIRECTION() As String = {"1 - Short", "2 - Medium", "3 - Short & Medium", "4 - Long", "5 - Short & Long", "6 - Medium & Long", "7 - All"}
        Dim SEARCHDIRECTION() As Integer = {1, 2, 3, 4, 5, 6, 7}

        Dim asFINDREVERSALS() As String = {"0 - Breaks Only", "1 - Breaks & Reversals", "2 - Reversals Only"}
        Dim FINDREVERSALS() As Integer = {0, 1, 2}

        Dim asMETHOD() As String = {"1 - Search For Lines", "2 - Use Medium Min/Max", "3 - Use Long Min/Max"}
        Dim METHOD() As Integer = {1, 2, 3}

        Dim asPATTERNTOPLOT() As String = {"-1 - Formed Lines Only", "0 - All Lines", "1 - Formed and Forming"}
        Dim PATTERNTOPLOT() As Integer = {-1, 0, 1}

        System.Diagnostics.Debug.Assert(asSEARCHDIRECTION.Length = SEARCHDIRECTION.Length)
        System.Diagnostics.Debug.Assert(asFINDREVERSALS.Length = FINDREVERSALS.Length)
        System.Diagnostics.Debug.Assert(asMETHOD.Length = METHOD.Length)
        System.Diagnostics.Debug.Assert(asPATTERNTOPLOT.Length = PATTERNTOPLOT.Length)

        ' Lines up with enuPARMS and with the other 15-entry arrays below; only the Method
        ' parameter and the last four are hidden from the user.
        mabParmIsEditable = New Boolean() {True, True, True, True, True, True, True, True, True, False, True, False, False, False, False}

        Dim asPARMNAMES() As String = {"Pivots Term", "Break Type", "Min Pivots on Trendline", "Min Length", "Max Length", "Min Distance btw Points", "Max Distance btw Points", "Min Slope", "Max Slope", "Method", "Display Bands", "ATR Multiplier", "Distance Limit (x Length)", "Correlation Coefficient", "Patterns to Return"}
        Dim aenuPARMTYPES() As enuParamType = {enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeEnum}

        ' CInt(False) stores 0, so bands are off by default; RunPatterns treats any nonzero value,
        ' including the -1 from CInt(True), as on.
        Dim afDEFAULT() As Single = {CSng(mnPivotTerm), CSng(mnFindReversals), mnMinPoints, 0, 256, 0, 256, 0, 100000, CSng(mnMethod), CInt(mbDrawATRBand), mfATRMultiplier, mfDistanceLimit, mfLSFitR2, CSng(mnPatternsToReturn)}
        Dim afMULTIPLIER() As Single = {1, 0, 2, 0, 0, 0, 0, 0, 0, 1, 0, 0, 1, 0.9F, -1}
        Dim afBASE() As Single = {7, 1, 4, 256, 256, 256, 256, 10, 1000, 3, -1, 4, 10, 1, 1}
        Dim abLOOPOVER() As Boolean = {False, False, False, False, False, False, False, False, False, False, False, False, False, False, False}
        ' Only the four enum parameters carry a choice list; all others use Nothing with a count
        ' of 0.
        Dim asLIST()() As String = {asSEARCHDIRECTION, asFINDREVERSALS, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, asMETHOD, Nothing, Nothing, Nothing, Nothing, asPATTERNTOPLOT}
        Dim anLISTBASE()() As Integer = {SEARCHDIRECTION, FINDREVERSALS, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, METHOD, Nothing, Nothing, Nothing, Nothing, PATTERNTOPLOT}
        Dim anLISTCOUNT() As Integer = {SEARCHDIRECTION.Length, FINDREVERSALS.Length, 0, 0, 0, 0, 0, 0, 0, METHOD.Length, 0, 0, 0, 0, PATTERNTOPLOT.Length}
        Dim abOPTLOOPOVER() As Boolean = {False, False, False, False, False, False, False, False, False, False, False, False, False, False, False}
        Dim afOPTINCR() As Single = {1, 1, 1, 10, 10, 10, 10, 0.1F, 10, 1, 1, 1, 1, 0.1F, 1}

        ' DrawPatternLines depends on this band order: the first two bands are formed lines, the
        ' next two are their extensions, index 4 is the forming line and index 5 is the ATR band;
        ' colors and styles run in parallel.
        Dim asBANDNAMES() As String = {"Shorts", "Longs", "Short Extension", "Long Extension", "Forming Line", "Band"}
        Dim acolBAND() As Color = {Color.Red, Color.LimeGreen, Color.Red, Color.LimeGreen, Color.Gray, Color.Gray}
        Dim aenumSTYLE() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDot, enuLineStyle.enuLineStyleDot, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anWIDTH() As Short = {1, 1, 1, 1, 1, 1}
        Dim anBANDDEFAULT() As Integer = {1, 55, 60, 40, 30}
        Dim afBANDOPTLOOP() As Single = {0, 2, 3, 4, 5}

        System.Diagnostics.Debug.Assert(asPARMNAMES.Length = 15)
        System.Diagnostics.Debug.Assert(aenuPARMTYPES.Length = 15)
        System.Diagnostics.Debug.Assert(afDEFAULT.Length = 15)
        System.Diagnostics.Debug.Assert(afMULTIPLIER.Length = 15)
        System.Diagnostics.Debug.Assert(afBASE.Length = 15)
        System.Diagnostics.Debug.Assert(abLOOPOVER.Length = 15)
        System.Diagnostics.Debug.Assert(asLIST.Length = 15)
        System.Diagnostics.Debug.Assert(anLISTBASE.Length = 15)
        System.Diagnostics.Debug.Assert(anLISTCOUNT.Length = 15)
        System.Diagnostics.Debug.Assert(abOPTLOOPOVER.Length = 15)
        System.Diagnostics.Debug.Assert(afOPTINCR.Length = 15)
        System.Diagnostics.Debug.Assert(mabParmIsEditable.Length = 15)

        ' One display band per name, which is why the color and style arrays must have the same
        ' count.
        nNumBreakStrengths = asBANDNAMES.Length

        System.Diagnostics.Debug.Assert(acolBAND.Length = nNumBreakStrengths)
        System.Diagnostics.Debug.Assert(aenumSTYLE.Length = nNumBreakStrengths)

        '-- description of the pattern
        Const sDESCRIPTION As String = "Trendline patterns form across pivot point peaks and valleys.  When the line is broken, the price will follow through with a move in the new direction."
        Me.InitializeDescription("Trendlines", "TLN", sDESCRIPTION)

        '-- parameters for the pattern
        Me.InitializeParameters(enuPARMS.enuNumParameters, asPARMNAMES, aenuPARMTYPES, afDEFAULT)

        '-- display settings
        Me.InitializeDisplaySettings(nNumBreakStrengths, asBANDNAMES, acolBAND, aenumSTYLE, anWIDTH)

        '-- parameter display settings
        Me.InitializeParameterDisplaySettings(afMULTIPLIER, afBASE, abLOOPOVER, anLISTCOUNT, anLISTBASE, asLIST)

        '-- measurement names
        Me.InitializeSystemMeasurements(enuMEAS.enuNumMeasurements, asMeasurementNames)

        '-- default strength settings
        Me.InitializeDefaultStrengthSettings(anBANDDEFAULT, afBANDOPTLOOP)

        '-- optimization
        Me.InitializeOptimization(afMULTIPLIER, afBASE, afOPTINCR, abOPTLOOPOVER)
    End Sub

    Public Overloads Overrides Function FindPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atResults() As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As TypePatternResult()
        Dim sl As New SortedList
        Dim slForming As New SortedList

        If oDP.NumRec <= nFORMINGLINE Then Return Nothing

        ' The lists are passed ByRef, and RunPatterns replaces them with new empty lists when
        ' rebuilding prior results reports an error, so GetResults reads whatever list RunPatterns
        ' leaves behind.
        Call RunPatterns(nStartRec, nEndRec, oDP, oIndicatorLib, Nothing, atResults, sl, slForming, Nothing)

        Return GetResults(sl)

    End Function

    Public Overloads Overrides Function FindAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase) As TypePatternData()
        Dim sl As New SortedList
        Dim slForming As New SortedList

        If oDP.NumRec <= nFORMINGLINE Then Return Nothing

        ' Searches every record with no prior results to rebuild.
        Call RunPatterns(0, oDP.NumRec - 1, oDP, oIndicatorLib, Nothing, Nothing, sl, slForming, Nothing)
        Return GetData(sl)

    End Function

    Public Overloads Function FindIndicatorPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal atResults() As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal afInd() As Single) As TypePatternResult()
        Dim sl As New SortedList
        Dim slForming As New SortedList

        If oDP.NumRec <= nFORMINGLINE Then Return Nothing

        ' A non-Nothing afInd makes RunPatterns search the indicator series instead of the price
        ' arrays.
        Call RunPatterns(nStartRec, nEndRec, oDP, oIndicatorLib, Nothing, atResults, sl, slForming, afInd)

        Return GetResults(sl)

    End Function

    Public Overloads Overrides Sub PlotAllPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        Dim sl As New SortedList
        Dim slForming As New SortedList
        Dim slDataList As DictionaryEntry
        Dim oBlob As CBlob
        Dim oTLData As CTrendline.structData
        Dim oLines As New CMultiLines
        Dim tPatterns As structPatterns
        Dim afData(1)() As Single

        ' Drawing always reads price low, high and close, so blob data selections are looked up in
        ' price arrays.
        oTLData = New CTrendline.structData(oDP.ArrLow, oDP.ArrHigh, oDP.ArrClose, oDP, False)
        Call RunPatterns(0, oDP.NumRec - 1, oDP, oIndicatorLib, oPlot, Nothing, sl, slForming, Nothing)

        afData(0) = oDP.ArrLow
        afData(1) = oDP.ArrHigh

        ' Each stored pattern is drawn from its own blob and key; all lines are collected first
        ' and then plotted in one call.
        For Each slDataList In sl
            tPatterns = CType(slDataList.Value, structPatterns)
            oBlob = CType(tPatterns.oBlob, CBlob)

            DrawPatternLines(oBlob, tPatterns.tKey.nStartRec, tPatterns.tKey.nEndRec, tPatterns.nDirection, tPatterns.tKey.nType, oLines, oTLData, oIndicatorLib)
        Next

        ' The band index stored on each line selects its entry in the base class's color, style
        ' and width arrays.
        Call oLines.PlotPriceMultiLine(manLineColor, manLineStyle, manLineWidth, oPlot)

    End Sub

    Public Overloads Overrides Sub PlotSpecificPattern(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal tResult As TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
        Dim oBlob As CBlob
        Dim oTLData As CTrendline.structData
        Dim oLines As New CMultiLines

        oTLData = New CTrendline.structData(oDP.ArrLow, oDP.ArrHigh, oDP.ArrClose, oDP, False)
        ' DecodeBlob returns Nothing when either record is outside the data, and the method then
        ' draws nothing.
        oBlob = CBlob.DecodeBlob(tResult.anBlobData, nStartRec, nEndRec, oDP.NumRec)

        If oBlob Is Nothing OrElse oBlob.bHasError Then Return

        DrawPatternLines(oBlob, nStartRec, nEndRec, tResult.nDirection, tResult.nType, oLines, oTLData, oIndicatorLib)
        Call oLines.PlotPriceMultiLine(manLineColor, manLineStyle, manLineWidth, oPlot)

    End Sub

    Public Sub PlotIndicatorPatterns(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal atResults() As TypePatternResult, _
                                     ByVal afInd() As Single, ByVal afMin() As Single, ByVal afMax() As Single, ByVal bPriceChart As Boolean)
        Dim oBlob As CBlob
        Dim oTLData As CTrendline.structData
        Dim oLines As New CMultiLines
        Dim tResult As TypePatternResult
        Dim nStartRec As Integer
        Dim nEndRec As Integer

        ' The indicator fills both the low and high slots, so either data selection stored in a
        ' blob reads the indicator values.
        oTLData = New CTrendline.structData(afInd, afInd, Nothing, oDP, True)

        For Each tResult In atResults
            ' Results carry dates rather than records; a result is skipped when either of its
            ' dates maps to a negative record.
            nStartRec = oDP.FindRecordByDate(tResult.dStartDate)
            nEndRec = oDP.FindRecordByDate(tResult.dEndDate)

            If (nStartRec >= 0 AndAlso nEndRec >= 0) Then
                oBlob = CBlob.DecodeBlob(tResult.anBlobData, nStartRec, nEndRec, oDP.NumRec)

                If Not oBlob.bHasError Then Call DrawPatternLines(oBlob, nStartRec, nEndRec, tResult.nDirection, tResult.nType, oLines, oTLData, oIndicatorLib)
            End If
        Next

        ' Price charts use the price plot call, while indicator panes are plotted against the
        ' supplied afMin and afMax.
        If bPriceChart Then
            Call oLines.PlotPriceMultiLine(manLineColor, manLineStyle, manLineWidth, oPlot)
        Else
            Call oLines.PlotFullMultiLine(manLineColor, manLineStyle, manLineWidth, oPlot, afMin, afMax)
        End If
    End Sub

    Private Sub DrawPatternLines(ByVal oBlob As CBlob, ByVal nStartRec As Integer, ByVal nEndRec As Integer, _
                                 ByVal nDirection As enuSignalSign, ByVal nType As enuPatternType, _
                                 ByRef oLines As CMultiLines, ByVal oData As CTrendline.structData, _
                                 ByVal oIndicatorLib As CIndicatorLibBase)
        Dim nIndex As Integer
        Dim dSlope As Double
        Dim dIntercept As Double
        Dim fCorrelationCoef As Single
        Dim fSave, fNewValue As Single
        Dim nBandType As Short
        Dim anBandRecs()() As Integer
        Dim afBand()() As Single

        nIndex = nStartRec
        fSave = oData.ArrData(oBlob.nDataSelection)(nIndex)
        fNewValue = oData.ArrData(oBlob.nDataSelection)(oBlob.nLastTouch)
        ' Uses the same two points as SlopeTest, the value at the start record and the value at
        ' the last touch, and then extends that line to the break record.
        Call CLeastSquares.PointSlope(nIndex, fSave, oBlob.nLastTouch, fNewValue, dSlope, dIntercept, fCorrelationCoef)
        Dim endvalue As Single
        endvalue = CSng(CLeastSquares.Value(dSlope, dIntercept, CSng(oBlob.nIndexBreakRec)))
        ' Band choice: extensions add 2 to SignToData's result, formed lines use that result
        ' directly, and anything else is a forming line. A result of 0 or 1 therefore picks Shorts
        ' or Longs, and the extension offset picks the matching extension band.
        If oBlob.bIsExtension Then
            nBandType = CShort(CTrendline.SignToData(nDirection) + 2)
        Else
            If nType = enuPatternType.enuPatternFormed Then
                nBandType = CShort(CTrendline.SignToData(nDirection))
            Else
                nBandType = nFORMINGLINE
            End If
        End If

        oLines.AddNewLine(nIndex, fSave, oBlob.nIndexBreakRec, endvalue, nBandType, enuBoxStyle.enuBoxStyleNone, oData.oDP)

        ' ATRBands fills one record array and one value array for each side, and both sides are
        ' drawn in the ATR band style.
        If mbDrawATRBand Then
            ReDim anBandRecs(1)
            ReDim afBand(1)
            Call ATRBands(mfATRMultiplier, nStartRec, nEndRec, dSlope, dIntercept, anBandRecs(1), afBand(1), anBandRecs(0), afBand(0), oData, oIndicatorLib)
            Call oLines.AddNewLine(anBandRecs(1), afBand(1), anBandRecs(1).Length, nATRBAND, enuBoxStyle.enuBoxStyleNone)
            Call oLines.AddNewLine(anBandRecs(0), afBand(0), anBandRecs(0).Length, nATRBAND, enuBoxStyle.enuBoxStyleNone)
        End If

    End Sub

    Public Overrides Function GetAllPatternCodes() As String()
        Return {"All"}
    End Function

    Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
        System.Diagnostics.Debug.Assert(False, "GetPatternCodeFromKey has not been implemented yet!")
        Return sKey
    End Function

    Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
        Return "Dummy Description"
    End Function

    Public Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
        Get
            Dim sDescription As String
            Dim sPatCode, sPivotTerm, sBreakStrength, sPatternDescription As String

            ' The key is split into pivot term, pattern code, break strength and description text;
            ' only the code and the description are used here.
            ParseThePatternKey(sKey, sPivotTerm, sPatCode, sBreakStrength, sPatternDescription)

            ' These codes come from DumpPattern; for example code "TLB" with description text "x"
            ' yields "Trend Line Break (x)", and an unknown code is shown as it is.
            Select Case sPatCode
                Case "TLB"
                    sDescription = "Trend Line Break (" & sPatternDescription & ")"
                Case "TLR"
                    sDescription = "Trend Line Reversal (" & sPatternDescription & ")"
                Case "TLF"
                    sDescription = "Forming Line (" & sPatternDescription & ")"

                Case "EXP"
                    sDescription = "Expired Line (" & sPatternDescription & ")"

                Case Else
                    sDescription = sPatCode & " (" & sPatternDescription & ")"
            End Select

            Return sDescription
        End Get
    End Property

    Public Overrides Function CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal nIndex As Integer) As Single()
        Return Nothing
    End Function

    Private Sub RunPatterns(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, _
                            ByVal oIndicatorLib As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal atResults() As TypePatternResult,
                            ByRef slPatternData As SortedList, ByRef slFormingData As SortedList, ByVal afInd() As Single)
        Dim nMeasurementIndex As Integer
        Dim nPivotTerm As EldeLin.enuTerm
        Dim oTLData As CTrendline.structData

        ' Parameters are stored as Single and cast straight to their enum types, so a value with
        ' no matching enum member passes through unchecked.
        mnPivotTerm = CType(mafParamValue(enuPARMS.enuParmPivotTerm), CTrendline.enuPivotTerms)
        mnFindReversals = CType(mafParamValue(enuPARMS.enuParmFindReversals), CTrendline.enuExtendStop)
        mnMinPoints = CInt(mafParamValue(enuPARMS.enuParmMinPoints))
        mnMethod = CType(mafParamValue(enuPARMS.enuParmMethod), CPatternTrendlines.enuMethod)
        mbDrawATRBand = (mafParamValue(enuPARMS.enuParmDrawATRBand) <> 0)
        mfATRMultiplier = mafParamValue(enuPARMS.enuParmATRMultiplier)
        mfDistanceLimit = mafParamValue(enuPARMS.enuParmDistanceLimit)
        mfLSFitR2 = mafParamValue(enuPARMS.enuParmR2)
        mnPatternsToReturn = CType(mafParamValue(enuPARMS.enuParmPatterns), modCommonPattern.enuPatterns)

        ' With fewer than two minimum points the search never runs, and the lists are returned
        ' exactly as they were given.
        If mnMinPoints < 2 Then Return
        If afInd Is Nothing Then
            oTLData = New CTrendline.structData(oDP.ArrLow, oDP.ArrHigh, oDP.ArrClose, oDP, False)
        Else
            oTLData = New CTrendline.structData(afInd, afInd, Nothing, oDP, True)
        End If
        ' The 14-bar ATR sets the distance tolerance in FindNewPatterns and the widths of the
        ' drawn bands.
        oTLData.InitAverageTrueRange(14, oIndicatorLib)

        ' Min/max data is prepared only for the two min/max methods, which MMPivot then reads.
        If mnMethod <> enuMethod.enuMethodSearchForLines Then
            oTLData.InitMinMaxData(mnMethod)
        End If

        ' The call returns False when there are no prior results. On any decode or rebuild error,
        ' all rebuilt patterns are discarded and the search starts from empty lists.
        If RebuildPatterns(atResults, slPatternData, slFormingData, oTLData) Then
            atResults = Nothing
            slPatternData = New SortedList
            slFormingData = New SortedList
        End If

        nMeasurementIndex = 1
        ' Bit 1 << term enables each term; for a value of 5 (binary 101) the first and third terms
        ' are searched and the second is skipped, matching "5 - Short & Long".
        For nPivotTerm = CType(0, EldeLin.enuTerm) To enuTerm.enuTermLong
            If (mnPivotTerm And nMeasurementIndex) <> 0 Then
                ' A term whose pivot points cannot be initialised is skipped; the same oTLData is
                ' reloaded for each term.
                If oTLData.InitPivotPoints(nPivotTerm, oIndicatorLib) Then
                    Call PatternTrendlineBreaks(nStartRec, nEndRec, oTLData, slPatternData, slFormingData)
                End If
            End If
            nMeasurementIndex <<= 1
        Next nPivotTerm

        slPatternData.TrimToSize()

        ' Expects every forming line rebuilt from prior results to have been consumed by the pass
        ' for its own pivot term.
        System.Diagnostics.Debug.Assert(slFormingData.Count = 0)
    End Sub

    Private Sub PatternTrendlineBreaks(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oTLData As CTrendline.structData, _
                                       ByRef slPatternData As SortedList, ByRef slFormingData As SortedList)

        ' Reloaded forming lines are extended before new lines are searched; DumpPattern's key
        ' check keeps a line that both passes produce from being stored twice.
        Call ProcessFormingPatterns(oTLData, slPatternData, slFormingData)
        Call FindNewPatterns(oTLData, slPatternData, nStartRec, nEndRec)

    End Sub

    Private Sub ProcessFormingPatterns(ByVal oTLData As CTrendline.structData, _
                                       ByRef slPatternData As SortedList, ByRef slFormingData As SortedList)

        Dim oBlob As CBlob
        Dim oTL As New CTrendline(mfLSFitR2, mnMinPoints)
        Dim tPattern As structPatterns
        Dim nIndex As Integer

        ' Iterates backwards because RemoveAt shifts the entries after the removed index.
        For nIndex = slFormingData.Count - 1 To 0 Step -1
            tPattern = CType(slFormingData.GetByIndex(nIndex), structPatterns)
            oBlob = CType(tPattern.oBlob, CBlob)

            ' Only lines of the term currently loaded into oTLData are taken; lines of other terms
            ' stay for their own pass.
            If oBlob.nPivotTerm = oTLData.nPivotTerm Then
                slFormingData.RemoveAt(nIndex)

                ' An entry with a negative record is still removed but is not extended again.
                If tPattern.tKey.nStartRec >= 0 AndAlso tPattern.tKey.nEndRec >= 0 Then
                    ' Rebuilds a two-point forming line from the stored key and blob: first found
                    ' at the start record, last found at the stored last touch, and the line
                    ' fitted through their data values.
                    oTL.Type = enuPatternType.enuPatternForming
                    oTL.DataSelection = oBlob.nDataSelection
                    oTL.StepDir = 1

                    oTL.IndexFoundAt = tPattern.nFormRec
                    oTL.IndexFirstData = tPattern.tKey.nStartRec
                    oTL.IndexFirstFound = tPattern.tKey.nStartRec

                    '-- before using this line again, we need to update the end date for the new
                    '   pattern and not the old one
                    oTL.IndexLastData = tPattern.tKey.nEndRec - 1
                    oTL.IndexLastFound = oBlob.nLastTouch
                    oTL.SetTouchingPivots(New Integer() {oTL.IndexFirstFound, oTL.IndexLastFound})

                    Call CLeastSquares.PointSlope(oTL.IndexFirstFound, oTLData.ArrData(oTL.DataSelection)(oTL.IndexFirstFound), _
                                                  oTL.IndexLastFound, oTLData.ArrData(oTL.DataSelection)(oTL.IndexLastFound), _
                                                  oTL.CoefA, oTL.CoefB, oTL.CorrelationCoef)

                    ' Continues the line past its previous end, where it can now become formed,
                    ' expired or forming again.
                    Call ExtendLine(oTL, slPatternData, oTLData)

                End If
            End If
        Next nIndex

    End Sub

    Private Sub FindNewPatterns(ByVal oTLData As CTrendline.structData, _
                                ByRef slPatternData As SortedList, _
                                ByVal nStartRec As Integer, _
                                ByVal nEndRec As Integer)

        Dim nFoundAtPivot As Integer
        Dim nFoundAt As Integer
        Dim nDataSelection As CTrendline.enuDataSelection
        Dim oTL As New CTrendline(mfLSFitR2, mnMinPoints)
        Dim fDistance, fValueBreak, fValuePreviousEnd As Single

        ' The loop depends on GetNextPivot to move nFoundAtPivot and nFoundAt forward; starting
        ' from -1 and nStartRec begins with the first pivot at or after the start record. One oTL
        ' object is reused, and each pass resets its selection and found position.
        nFoundAtPivot = -1
        oTL.StepDir = 1
        nFoundAt = nStartRec
        Do While CTrendline.GetNextPivot(oTLData, nDataSelection, nFoundAtPivot, nFoundAt)
            ' Gives the host a chance to process events and stops the search as soon as
            ' cancellation is requested.
            If goProcess IsNot Nothing Then
                goProcess.DoEvents(False)
                If goProcess.ProcessIsCanceled Then Return
            End If
            oTL.DataSelection = nDataSelection
            oTL.IndexFoundAt = nFoundAt

            ' An unrecognised method value ends the search for this term immediately.
            Select Case mnMethod
                Case enuMethod.enuMethodSearchForLines
                    oTL.ReverseFitPivots(CTrendline.enuStopCondition.AllowOneSkippedPivot, nFoundAt, oTLData, False)

                Case enuMethod.enuMethodUseMediumMinMax, enuMethod.enuMethodUseLongMinMax
                    oTL.MMPivot(mnMethod, nFoundAtPivot, nFoundAt, oTLData)

                Case Else
                    Return

            End Select

            ' The slope is checked again after ReduceDataNBars, because trimming the data can
            ' change the line.
            If oTL.IsRightSlope Then
                oTL.IndexLastData = oTL.IndexLastFound
                oTL.ReduceDataNBars(oTLData)
                If oTL.IsRightSlope Then
                    ' The found position is moved to the last touch only for the break search up
                    ' to nFoundAt, and then restored.
                    oTL.IndexFoundAt = oTL.IndexLastFound
                    oTL.IndexLastSearchBar = nFoundAt
                    oTL.ExtendToBreak(CTrendline.enuExtendConstraint.FitTheBreak, CTrendline.enuExtendStop.StopAtBreak, oTLData)
                    oTL.IndexFoundAt = nFoundAt

                    ' The line's value at the found pivot must lie within ATR times multiplier of
                    ' the data there; for example data 50, ATR 2 and multiplier 1 accept line
                    ' values from 48 to 52.
                    fValueBreak = CSng(oTL(nFoundAtPivot))
                    fDistance = oTLData.afATR(nFoundAtPivot) * mfATRMultiplier
                    fValuePreviousEnd = oTLData.ArrData(oTL.DataSelection)(nFoundAtPivot)

                    If oTL.PassedR2 AndAlso (fValuePreviousEnd - fDistance <= fValueBreak AndAlso fValueBreak <= fValuePreviousEnd + fDistance) Then
                        If oTL.FoundBreak Then
                            ' A line found at bar 100 is kept with a break at bar 97 (3 bars) and
                            ' dropped with a break at bar 96.
                            If nFoundAt - oTL.IndexBreakBounce <= nMAX_ALLOWABLE_BREAK_BEFORE_FOUND Then
                                Call DumpPattern(oTL, oTLData, slPatternData)
                            End If
                        Else
                            ' A line with no break yet is extended forward to look for a break or
                            ' bounce.
                            Call ExtendLine(oTL, slPatternData, oTLData)
                        End If
                    End If
                End If

            End If
        Loop

    End Sub

    Private Sub ExtendLine(ByRef oTL As CTrendline, ByRef slPatternData As SortedList, ByVal oTLData As CTrendline.structData)
        Dim bCaptureThisLine As Boolean

        Do
            ' Each pass limits the search to the distance limit counted from the line's first
            ' point.
            oTL.IndexLastSearchBar = MaxLengthTillExpiration(oTL, oTLData)
            oTL.ExtendToBreak(CTrendline.enuExtendConstraint.FitTheBreak, mnFindReversals, oTLData)

            ' An expired line produced by the extension is stored before the current line.
            bCaptureThisLine = (oTL.ExpiredLine IsNot Nothing)
            If bCaptureThisLine Then Call DumpPattern(oTL.ExpiredLine, oTLData, slPatternData)
            Call DumpPattern(oTL, oTLData, slPatternData)


            ' A bounce starts a new pass from the bounce record, so one line can yield a chain of
            ' reversals until a break or the limit ends it.
            If oTL.FoundBounce Then oTL.IndexFoundAt = oTL.IndexBreakBounce

        Loop While oTL.FoundBounce

    End Sub


    Private Sub DumpPattern(ByVal oTL As CTrendline, ByVal oTLData As CTrendline.structData, ByRef slPatternData As SortedList)
        Dim ePatCode As String
        Dim sWhileWhat As String
        Dim sNumTouch As String
        Dim bEncodeTwice As Boolean
        Dim oBlob As New CBlob
        Dim nMaxPivotLength As Integer
        Dim nMinPivotLength As Integer
        Dim abData() As Byte
        Dim fValues() As Single
        Dim nDirection As enuSignalSign
        Dim bEnds As Boolean
        Dim tKey As structPatternKey
        Dim nSaveEndRec As Integer
        Dim sKey As String
        Dim oPivot As enuTerm
        Dim nIndex As Integer

        ' 2000 is a starting value that any real gap replaces through Math.Min.
        nMinPivotLength = 2000
        nMaxPivotLength = 0
        ReDim fValues(5)

        Debug.Assert(oTL.IndexFirstFound < oTL.IndexBreakBounce)

        ' The key runs from the first touch to the later of the found position and the break or
        ' bounce, plus the type; a key that is already stored makes this call do nothing.
        tKey.nStartRec = oTL.IndexFirstFound
        tKey.nEndRec = Math.Max(oTL.IndexFoundAt, oTL.IndexBreakBounce)
        tKey.nType = oTL.Type


        If slPatternData.Contains(tKey) Then
            '-- already dumped this pattern line
        Else
            ePatCode = Nothing
            If oTL.Type = enuPatternType.enuPatternFormed Then
                If oTL.FoundBounce Then
                    ePatCode = "TLR"
                    nDirection = CType(-oTL.DataSign, enuSignalSign)

                    ' When the line was found more than one bar before its break or bounce, an
                    ' extra expired pattern ending one bar earlier is also recorded.
                    If oTL.IndexFoundAt < oTL.IndexBreakBounce - 1 Then bEncodeTwice = True

                    fValues(1) = -1

                ElseIf oTL.FoundBreak Then

                    ' In reversals-only mode breaks are not recorded.
                    If mnFindReversals = CTrendline.enuExtendStop.StopAtBounce Then
                        Return
                    End If

                    ePatCode = "TLB"
                    nDirection = CType(oTL.DataSign, enuSignalSign)


                    If oTL.IndexFoundAt < oTL.IndexBreakBounce - 1 Then bEncodeTwice = True

                    fValues(1) = 1
                Else
                    Debug.Assert(False, "Internal error")
                End If


            Else

                If oTL.Type = enuPatternType.enuPatternExpired Then
                    ePatCode = "EXP"
                    nDirection = enuSignalSign.enuNone
                Else
                    ePatCode = "TLF"
                    nDirection = enuSignalSign.enuNone
                    ' A forming line is stretched to the last record so that it is drawn and
                    ' encoded up to the end of the data.
                    oTL.IndexBreakBounce = oTLData.NumRec - 1
                End If

            End If

            sWhileWhat = LineSlopeWithSign(oTL.CoefB)
            ' Touch counts of five or more share one key text, so 7 pivots gives "5+" and 3 gives
            ' "3".
            sNumTouch = CStr(IIf(oTL.NumPivots >= 5, "5+", oTL.NumPivots))
            oPivot = TermAsPivotTerm(oTLData.nPivotTerm)

            ' Slots follow enuMEAS order.
            fValues(4) = oTL.CorrelationCoef
            fValues(0) = CSng(oTLData.nPivotTerm)
            fValues(5) = CSng(oTL.NumPivots)
            fValues(2) = CSng(LineSlopeInDegrees(oTL.CoefB))
            fValues(3) = CSng(oTL.LengthFromFirstFound)

            oBlob.nDataSelection = oTL.DataSelection
            oBlob.nPivotTerm = oTLData.nPivotTerm
            oBlob.nLastTouch = oTL.IndexLastFound
            oBlob.bIsExtension = False

            ' Only the first MinPoints touching pivots are measured. For MinPoints 3 and pivots
            ' 10, 18 and 30 the gaps are 8 and 12, and a break at 34 adds a gap of 4, giving a
            ' minimum of 4 and a maximum of 12.
            For nIndex = 1 To oTL.MinPoints - 1
                nMaxPivotLength = Math.Max(nMaxPivotLength, oTL.TouchingPivots(nIndex) - oTL.TouchingPivots(nIndex - 1))
                nMinPivotLength = Math.Min(nMinPivotLength, oTL.TouchingPivots(nIndex) - oTL.TouchingPivots(nIndex - 1))
            Next

            ' After the loop nIndex equals MinPoints, so nIndex - 1 is the last pivot that was
            ' measured.
            nMaxPivotLength = Math.Max(nMaxPivotLength, oTL.IndexBreakBounce - oTL.TouchingPivots(nIndex - 1))
            nMinPivotLength = Math.Min(nMinPivotLength, oTL.IndexBreakBounce - oTL.TouchingPivots(nIndex - 1))

            ' The key end is moved back one bar to record the expired line, then restored so that
            ' the main pattern keeps its own key.
            If bEncodeTwice Then
                nSaveEndRec = oTL.IndexBreakBounce
                tKey.nEndRec -= 1

                If slPatternData.Contains(tKey) = False Then
                    sKey = "EXP"

                    sKey = MakePatternKey(oPivot, sKey, sWhileWhat, sNumTouch)

                    ' The expired copy's break cannot lie beyond its own shortened end.
                    oBlob.nIndexBreakRec = Math.Min(oTL.IndexBreakBounce, tKey.nEndRec)

                    abData = oBlob.EncodeBlob(oTLData, oTL.IndexFirstFound, oBlob.nIndexBreakRec, tKey.nEndRec)
                    bEnds = SlopeTest(tKey, oBlob, oTLData)

                    If oBlob.bHasError = False And nMinPivotLength >= ParameterValue(enuPARMS.enuParmMinDistPnts) And nMaxPivotLength <= ParameterValue(enuPARMS.enuParmMaxDistPnts) And bEnds Then
                        AddNewPattern(oPivot, ePatCode, sWhileWhat, sNumTouch, sKey, PatternDescription(sKey), msName, tKey.nStartRec, oTL.IndexFoundAt, tKey.nEndRec, enuPatternType.enuPatternExpired, enuSignalSign.enuNone, oBlob, abData, slPatternData, oTLData.oDP, fValues, mnPatternsToReturn, nMinPivotLength, nMaxPivotLength)

                    End If

                    oBlob.nIndexBreakRec = nSaveEndRec
                    ' The main pattern's found position then becomes the bar after the expired
                    ' copy.
                    oTL.IndexFoundAt = tKey.nEndRec + 1
                End If

                tKey.nEndRec += 1
            Else
                oBlob.nIndexBreakRec = oTL.IndexBreakBounce
            End If


            sKey = MakePatternKey(oPivot, ePatCode, sWhileWhat, sNumTouch)

            ' The blob is encoded relative to IndexFirstFound, which equals tKey.nStartRec;
            ' DecodeBlob needs that for its offsets to come back correctly.
            abData = oBlob.EncodeBlob(oTLData, oTL.IndexFirstFound, oTL.IndexBreakBounce, tKey.nEndRec)
            bEnds = SlopeTest(tKey, oBlob, oTLData)

            ' A pattern is stored only if its blob encoded, its pivot gaps lie within the
            ' parameter limits and its slope passes SlopeTest.
            If oBlob.bHasError = False And nMinPivotLength >= ParameterValue(enuPARMS.enuParmMinDistPnts) And nMaxPivotLength <= ParameterValue(enuPARMS.enuParmMaxDistPnts) And bEnds Then

                AddNewPattern(oPivot, ePatCode, sWhileWhat, sNumTouch, sKey, PatternDescription(sKey), msName, tKey.nStartRec, oTL.IndexFoundAt, tKey.nEndRec, oTL.Type, nDirection, oBlob, abData, slPatternData, oTLData.oDP, fValues, mnPatternsToReturn, nMinPivotLength, nMaxPivotLength)
            End If

        End If

    End Sub

    Private Function SlopeTest(ByVal tKey As structPatternKey, ByVal oBlob As CBlob, ByVal oTLData As CTrendline.structData) As Boolean
        Dim fSave, fNewValue, dSlope As Single
        Dim nIndex, nNewIndex As Integer

        nIndex = tKey.nStartRec
        fSave = oTLData.ArrData(oBlob.nDataSelection)(nIndex)
        nNewIndex = oBlob.nLastTouch
        fNewValue = oTLData.ArrData(oBlob.nDataSelection)(nNewIndex)

        ' Start value 100 at record 10 and last touch 110 at record 20 give a raw slope of 1.0
        ' before normalising. If both records are equal, the division gives infinity or NaN, and
        ' the range test then returns False.
        dSlope = (fNewValue - fSave) / (nNewIndex - nIndex)
        dSlope = NormalizedSlope(oTLData, dSlope)

        ' The normalised slope's magnitude must lie inside the Min Slope to Max Slope range, so
        ' rising and falling lines are treated alike.
        Return (Math.Abs(dSlope) >= ParameterValue(enuPARMS.enuParmMinAngle) And Math.Abs(dSlope) <= ParameterValue(enuPARMS.enuParmMaxAngle))

    End Function

    Private Function MaxLengthTillExpiration(ByVal oTL As CTrendline, ByVal oTLData As CTrendline.structData) As Integer
        ' For a first found of 100, a first-to-found length of 20 and a limit of 5 the search
        ' stops at 200, or at the last record if that comes sooner.
        Return Math.Min(oTL.IndexFirstFound + CInt(oTL.LengthFirstFoundFoundAt * mfDistanceLimit), oTLData.NumRec - 1)
    End Function

    Private Function RebuildPatterns(ByVal atResults() As TypePatternResult, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList, ByVal oData As CTrendline.structData) As Boolean
        Dim nIndex As Integer
        Dim bError As Boolean
        Dim tPattern As structPatterns

        ' Returning Nothing from a Boolean function yields False, meaning no rebuild error.
        If atResults Is Nothing Then Return Nothing

        For nIndex = 0 To atResults.Length - 1
            ' Errors accumulate with Or, so a single bad result marks the whole rebuild as failed.
            ' A blob that decodes to Nothing because its records are out of range is skipped
            ' without being flagged.
            bError = bError Or tPattern.RebuildPattern(atResults(nIndex), oData.oDP)
            tPattern.oBlob = CBlob.DecodeBlob(atResults(nIndex).anBlobData, tPattern.tKey.nStartRec, tPattern.tKey.nEndRec, oData.NumRec)
            If tPattern.oBlob IsNot Nothing Then
                bError = bError Or CType(tPattern.oBlob, CBlob).bHasError

                ' Forming lines go to their own list so that ProcessFormingPatterns can extend
                ' them again; all other types go straight to the results.
                If tPattern.tKey.nType = enuPatternType.enuPatternForming Then
                    If slFormingData.Contains(tPattern.tKey) = False Then
                        slFormingData.Add(tPattern.tKey, tPattern)
                    End If
                Else
                    If slPatternData.Contains(tPattern.tKey) = False Then
                        slPatternData.Add(tPattern.tKey, tPattern)
                    End If
                End If
            End If
        Next nIndex

        Return bError

    End Function

    ''' <summary>
    ''' Holds the compact per-pattern state saved with each result: which data array, which pivot
    ''' term, whether the line is an extension, and the last-touch and break records, plus an error
    ''' flag that encoding and decoding set.
    ''' </summary>
    Public Class CBlob
        Public nDataSelection As CTrendline.enuDataSelection
        Public nPivotTerm As enuTerm
        Public bIsExtension As Boolean

        Public nLastTouch As Integer
        Public nIndexBreakRec As Integer

        Public bHasError As Boolean

        ''' <summary>
        ''' Bit layout: 1 bit data selection, 2 bits pivot term, 1 bit extension flag, 11 bits
        ''' last-touch offset, 1 bit break flag, and optionally 11 bits break offset, all offsets
        ''' measured from nFirstPivot.
        ''' </summary>
        Public Function EncodeBlob(ByVal oTLData As CTrendline.structData, ByVal nFirstPivot As Integer, _
                                   ByVal nIndexBreakRec As Integer, ByVal nEndRec As Integer) As Byte()
            Dim oEncoder As New CBitEncoder
            Dim nLength As Integer
            Dim nBreakLength As Integer

            nLength = nLastTouch - nFirstPivot
            nBreakLength = nIndexBreakRec - nFirstPivot

            ' Offsets above 2047 do not fit in 11 bits, so the blob is flagged as an error and
            ' nothing is encoded.
            If nLength > 2047 OrElse nBreakLength > 2047 Then
                bHasError = True
                Return Nothing
            End If

            Call oEncoder.OpenBitEncoder(4)

            Call oEncoder.Encode(1, CInt(nDataSelection))
            Call oEncoder.Encode(2, CInt(nPivotTerm))
            Call oEncoder.Encode(1, bIsExtension)
            Call oEncoder.Encode(11, nLength) '11 bits = max of 2047

            Debug.Assert(nIndexBreakRec <= nEndRec)
            ' A break before the end record is stored explicitly. For first pivot 100, break 180
            ' and end 181 the stored offset is 80; a break at 181 stores only a 0 flag, and
            ' decoding restores it as the end record.
            If nIndexBreakRec < nEndRec Then
                Call oEncoder.Encode(1, True)
                Call oEncoder.Encode(11, nIndexBreakRec - nFirstPivot) '11 bits = max of 2047
            Else
                Call oEncoder.Encode(1, False)
            End If


            EncodeBlob = oEncoder.CloseBitEncoder()
            bHasError = bHasError Or oEncoder.HasError

        End Function

        ''' <summary>
        ''' Reads the fields in exactly the order and widths that EncodeBlob writes, adding
        ''' nStartRec back to each offset.
        ''' </summary>
        Public Shared Function DecodeBlob(ByVal aByte() As Byte, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nNumRec As Integer) As CBlob
            Dim oDecoder As New CBitEncoder
            Dim oBlob As New CBlob
            Dim bHasBreak As Boolean

            ' Returns Nothing when either record is outside the data, before any bits are read.
            If nStartRec < 0 Or nStartRec >= nNumRec Or nEndRec < 0 Or nEndRec >= nNumRec Then Return Nothing
            Call oDecoder.OpenBitDecoder(aByte)

            oBlob.nDataSelection = CType(oDecoder.Decode(1, GetType(System.Int32)), CTrendline.enuDataSelection)
            oBlob.nPivotTerm = CType(oDecoder.Decode(2, GetType(System.Int32)), enuTerm)
            oBlob.bIsExtension = CBool(oDecoder.Decode(1, GetType(System.Boolean)))
            oBlob.nLastTouch = CInt(oDecoder.Decode(11, GetType(System.Int32))) + nStartRec '11 bits = max of 2047
            bHasBreak = CBool(oDecoder.Decode(1, GetType(System.Boolean)))
            If bHasBreak Then
                oBlob.nIndexBreakRec = CInt(oDecoder.Decode(11, GetType(System.Int32))) + nStartRec '11 bits = max of 2047
            Else
                oBlob.nIndexBreakRec = nEndRec
            End If
            Call oDecoder.CloseBitDecoder()
            ' A decoder error or a last touch at or beyond the record count marks the blob as bad.
            oBlob.bHasError = oBlob.bHasError Or oDecoder.HasError Or oBlob.nLastTouch >= nNumRec

            Return oBlob
        End Function
    End Class

End Class
