' Scans price bars for horizontal support lines through low pivots and resistance lines through
' high pivots. It records each line when price breaks through it, reverses from it, or is still
' forming at the last bar; a line that expires is dropped without a record. Every public entry
' point goes through RunPatterns, which copies the parameter values into the m-prefixed fields, so
' later calls such as DrawPatternLines read whatever the latest run or PlotSpecificPattern loaded.
' For each selected pivot term, PatternSupportResistance steps bar by bar: FindNewLines starts
' forming lines, and a look-back test plus ProcessLine retire them through DumpReversal, DumpBreak
' and DumpPattern into slPatternData. CBlob carries each line's state and packs it into the byte
' data stored with each result.
Imports System.Drawing

Public Class CPatternSupportResistance
   Inherits EldeLin.CPatternBase

   ''' <summary>
   ''' The order fixes each parameter's index in mafParamValue and in every parallel array built in
   ''' the constructor; enuNumParameters is the count, 10, and each array length is asserted against
   ''' it.
   ''' </summary>
   Public Enum enuPARMS
      enuParmPivotTerm = 0
      enuParmFindReversals
      enuParmCorrelationCoeff
      enuParmMinLength
      enuParmMaxLength
      enuParmHLOverNPeriods
      enuParmAllowOnePivotBreak
      enuParmDrawATRBand
      enuParmATRMultiplier
      enuParmPatterns
      enuNumParameters
   End Enum

   ''' <summary>
   ''' Indexes the measurement array filled in DumpPattern; the first four names, with underscores
   ''' turned to spaces, become the displayed measurement names.
   ''' </summary>
   Public Enum enuMEAS
      Pivot_Term = 0
      Break_Type
      Num_Pivots
      Length
      enuNumMeasurements
   End Enum

   ''' <summary>
   ''' Per-side cache for CutoffLevel: while the latest pivot stays the same, the running extreme is
   ''' extended from nLastBar + 1 instead of being rescanned from the pivot.
   ''' </summary>
   Private Structure structCutoff
      Dim nPivot As Int32     'Last Cutoff pivot
      Dim nLastBar As Int32   'Last bar reviewed
      Dim fCutoff As Single   'Price of lowest / highest pivot
   End Structure

   ''' <summary>
   ''' Index into the line name, colour, style and width arrays set in the constructor; 2 selects
   ''' the grey "Forming" entry.
   ''' </summary>
   Private Const nFORMINGLINE As Integer = 2
   ''' <summary>
   ''' Index 3 selects the grey "Band" entry, used for both ATR band lines.
   ''' </summary>
   Private Const nATRBAND As Integer = 3

   ''' <summary>
   ''' Bit mask of pivot terms to scan: RunPatterns tests bits 4, 2 and 1 in turn, matching the 1 to
   ''' 7 lookup values built in the constructor.
   ''' </summary>
   Private mnPivotTerm As CTrendline.enuPivotTerms = CTrendline.enuPivotTerms.nAll
   Private mfATRMultiplier As Single = 0.25         'If = 0 then Same level, No ATR
   ''' <summary>
   ''' Default only; FindNewLines and ProcessLine overwrite it with 10 * (1 - r^2) from the
   ''' correlation coefficient before each use.
   ''' </summary>
   Private mfVisibilityMultiplier As Single = 3
   ''' <summary>
   ''' Only feeds the visibility multiplier: 0.85 gives 10 * (1 - 0.7225) = 2.775.
   ''' </summary>
   Private mfCorrelationCoeff As Single = 0.85
   Private mnMaxLength As Integer = 256            'Maximum length of line
   Private mnMinLength As Integer = 20             'Min length of line
   Private mbAllowOnePivotBreak As Boolean = True  'T/F to allow break of single pivot
   Private mbDrawATRBand As Boolean = False        'Draw ATR Band
   Private mnFindReversals As CTrendline.enuExtendStop = CTrendline.enuExtendStop.StopAtBreakOrBounce
   ''' <summary>
   ''' Passed to AddNewPattern with every pattern recorded by DumpPattern.
   ''' </summary>
   Private nPatternsToReturn As modCommonPattern.enuPatterns = modCommonPattern.enuPatterns.enuPatternsReturnAll

   ''' <summary>
   ''' One flag per enuPARMS entry; the ATR multiplier and patterns-to-return parameters are the two
   ''' not editable, so NumUserParms counts 8.
   ''' </summary>
   Public mabParmIsEditable() As Boolean = {True, True, True, True, True, True, True, True, False, False}
   Private mnNumUserEditable As Integer

   ''' <summary>
   ''' Builds the per-parameter arrays in enuPARMS order and hands them, with display, measurement,
   ''' strength and optimisation settings, to the base-class initializers. Defaults are taken from
   ''' the field initializers, so changing a field's initial value changes that parameter's default.
   ''' </summary>
   Public Sub New()
      MyBase.New()
      Dim sDescription As String = "Support is a level on the chart where buying interest is sufficiently strong to overcome selling pressure.  " + _
                                   "Resistance is a level on the market where selling pressure overcomes buying pressure."
      Dim anType() As EldeLin.enuParamType
      Dim asParamName() As String
      Dim afDefault() As Single
      Dim afMin() As Single
      Dim afMax() As Single
      Dim abUsed() As Boolean
      Dim anNumValue() As Integer
      Dim aasValues()() As String
      Dim anValues()() As Integer
      Dim abOptimize() As Boolean
      Dim afStep() As Single
      Dim asLineName() As String
      Dim aclrColors() As Color
      Dim aeLineStyles() As EldeLin.enuLineStyle
      Dim anWidth() As Short
      Dim anStrength() As Integer
      Dim afStrength() As Single
      Dim asMeasureName() As String = [Enum].GetNames(GetType(enuMEAS))
      ' GetNames also returns enuNumMeasurements as a fifth name; resizing to enuNumMeasurements
      ' entries drops that trailing name so only the four real measurements remain.
      ReDim Preserve asMeasureName(enuMEAS.enuNumMeasurements - 1)

      '======================================
      'Names of measurements
      '======================================
      For nLoop As Int32 = 0 To 3
         ' Turns names such as Pivot_Term into Pivot Term; the bound 3 covers exactly the four
         ' entries left after the resize.
         asMeasureName(nLoop) = asMeasureName(nLoop).Replace("_", " ")
      Next

      '======================================
      'Values only used with Lookup parameters
      '======================================
      Dim aasDirectionName() As String = {"1 - Short", "2 - Medium", "3 - Short & Medium", "4 - Long", _
                                          "5 - Short & Long", "6 - Medium & Long", "7 - All"}
      ' Lookup values for Term of Pivots; each is a bit mask of terms, so 5 selects the terms
      ' tested by bits 4 and 1 in RunPatterns.
      Dim anDirectionValue() As Integer = {1, 2, 3, 4, 5, 6, 7}
      System.Diagnostics.Debug.Assert(aasDirectionName.Length = anDirectionValue.Length)

      Dim aasFindReversalName() As String = {"0 - Breaks Only", "1 - Breaks & Reversals", "2 - Reversals Only"}
      ' Lookup values for Break Type, read back in RunPatterns as a CTrendline.enuExtendStop.
      Dim anBreakTypeValue() As Integer = {0, 1, 2}
      System.Diagnostics.Debug.Assert(aasFindReversalName.Length = anBreakTypeValue.Length)

      Dim aasPatternsName() As String = {"-1 - Formed Lines Only", "0 - All Lines", "1 - Formed and Forming"}
      Dim anPatternsValue() As Integer = {-1, 0, 1}
      System.Diagnostics.Debug.Assert(aasPatternsName.Length = anPatternsValue.Length)

      '-----------------------------------------------------------------------------------------------------------
      anType = New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeEnum, _
                                          EldeLin.enuParamType.enuParamTypeEnum, _
                                          EldeLin.enuParamType.enuParamTypeFloat, _
                                          EldeLin.enuParamType.enuParamTypeInteger, _
                                          EldeLin.enuParamType.enuParamTypeInteger, _
                                          EldeLin.enuParamType.enuParamTypeInteger, _
                                          EldeLin.enuParamType.enuParamTypeBoolean, _
                                          EldeLin.enuParamType.enuParamTypeBoolean, _
                                          EldeLin.enuParamType.enuParamTypeFloat, _
                                          EldeLin.enuParamType.enuParamTypeBoolean}

      asParamName = New String() {"Term of Pivots", _
                                  "Break Type", _
                                  "Correlation Coefficient", _
                                  "Min Length", _
                                  "Max Length", _
                                  "High/Low over N Periods", _
                                  "Allow One Pivot Breaks", _
                                  "Draw ATR Band", _
                                  "ATR Multiplier", _
                                  "Patterns to Return"}

      ' Boolean fields go through CInt, which in VB gives -1 for True and 0 for False; RunPatterns
      ' reads them back as true for any nonzero value. High/Low over N Periods defaults to 20
      ' bars.
      afDefault = New Single() {CInt(mnPivotTerm), _
                                CInt(mnFindReversals), _
                                mfCorrelationCoeff, _
                                mnMinLength, _
                                mnMaxLength, _
                                20, _
                                CInt(mbAllowOnePivotBreak), _
                                CInt(mbDrawATRBand), _
                                mfATRMultiplier, _
                                nPatternsToReturn}

      afMin = New Single() {1, _
                            0, _
                            0, _
                            1, _
                            1, _
                            0, _
                            0, _
                            0, _
                            0, _
                            0}

      afMax = New Single() {7, _
                            2, _
                            1, _
                            250, _
                            2000, _
                            50, _
                            -1, _
                            -1, _
                            5, _
                            -1}

      abUsed = New Boolean() {False, _
                              False, _
                              False, _
                              False, _
                              False, _
                              False, _
                              False, _
                              False, _
                              False, _
                              False}

      ' Only the first two parameters are lookups; the rest have Nothing here and a value count of
      ' 0 below.
      aasValues = New String()() {aasDirectionName, _
                                  aasFindReversalName, _
                                  Nothing, _
                                  Nothing, _
                                  Nothing, _
                                  Nothing, _
                                  Nothing, _
                                  Nothing, _
                                  Nothing, _
                                  Nothing}
      anValues = New Integer()() {anDirectionValue, _
                                  anBreakTypeValue, _
                                  Nothing, _
                                  Nothing, _
                                  Nothing, _
                                  Nothing, _
                                  Nothing, _
                                  Nothing, _
                                  Nothing, _
                                  Nothing}

      anNumValue = New Integer() {anDirectionValue.Length, _
                                  anBreakTypeValue.Length, _
                                  0, _
                                  0, _
                                  0, _
                                  0, _
                                  0, _
                                  0, _
                                  0, _
                                  0}

      abOptimize = New Boolean() {False, _
                                  False, _
                                  False, _
                                  False, _
                                  False, _
                                  False, _
                                  False, _
                                  False, _
                                  False, _
                                  False}

      afStep = New Single() {1, _
                             1, _
                             0.05, _
                             5, _
                             25, _
                             1, _
                             1, _
                             1, _
                             1, _
                             1}

      '-----------------------------------------------------------------------------------------------------------
      'Set color, line style and width
      '-----------------------------------------------------------------------------------------------------------
      asLineName = New String() {"Breaks Down", "Breaks Up", "Forming", "Band"}

      ' Colours follow the asLineName order, so line type 0 from DrawPatternLines draws red, 1
      ' lime green, and 2 and 3 grey.
      aclrColors = New Color() {Color.Red, Color.LimeGreen, Color.Gray, Color.Gray}
      aeLineStyles = New EldeLin.enuLineStyle() {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid}
      anWidth = New Short() {1, 1, 1, 1}

      '-----------------------------------------------------------------------------------------------------------
      ' Strength settings
      '-----------------------------------------------------------------------------------------------------------
      anStrength = New Integer() {1, 5, 10, 12, 13}
      ' Both strength arrays are passed unchanged to InitializeDefaultStrengthSettings.
      afStrength = New Single() {0, 1, 3, 4, 5}

      '-----------------------------------------------------------------------------------------------------------
      Debug.Assert(asParamName.Length = enuPARMS.enuNumParameters)
      ' Like the other asserts here, this runs only in debug builds; a parameter added to enuPARMS
      ' needs an entry in every one of these arrays.
      Debug.Assert(anType.Length = enuPARMS.enuNumParameters)
      Debug.Assert(afDefault.Length = enuPARMS.enuNumParameters)
      Debug.Assert(afMin.Length = enuPARMS.enuNumParameters)
      Debug.Assert(afMax.Length = enuPARMS.enuNumParameters)
      Debug.Assert(abUsed.Length = enuPARMS.enuNumParameters)
      Debug.Assert(aasValues.Length = enuPARMS.enuNumParameters)
      Debug.Assert(anValues.Length = enuPARMS.enuNumParameters)
      Debug.Assert(anNumValue.Length = enuPARMS.enuNumParameters)
      Debug.Assert(abOptimize.Length = enuPARMS.enuNumParameters)
      Debug.Assert(afStep.Length = enuPARMS.enuNumParameters)
      Debug.Assert(mabParmIsEditable.Length = enuPARMS.enuNumParameters)

      ' The colour and style arrays must have one entry per line name, since the line type chosen
      ' in DrawPatternLines indexes them.
      Dim nNumElements As Int32 = asLineName.Length
      Debug.Assert(aclrColors.Length = nNumElements)
      Debug.Assert(aeLineStyles.Length = nNumElements)

      ' afMin and afMax serve both as display ranges and as optimisation bounds, with afStep
      ' giving the optimisation increment.
      InitializeDescription("Support and Resistance", "SR", sDescription)
      InitializeParameters(enuPARMS.enuNumParameters, asParamName, anType, afDefault)
      InitializeDisplaySettings(nNumElements, asLineName, aclrColors, aeLineStyles, anWidth)
      InitializeParameterDisplaySettings(afMin, afMax, abUsed, anNumValue, anValues, aasValues)
      InitializeSystemMeasurements(enuMEAS.enuNumMeasurements, asMeasureName)
      InitializeDefaultStrengthSettings(anStrength, afStrength)
      InitializeOptimization(afMin, afMax, afStep, abOptimize)
   End Sub

   ''' <summary>
   ''' Returns True so prior results can be passed in as atResults, which RunPatterns rebuilds into
   ''' lines before scanning.
   ''' </summary>
   Public Overrides ReadOnly Property UsesPriorResults() As Boolean
      Get
         Return True
      End Get
   End Property

   ''' <summary>
   ''' Counts the True entries in mabParmIsEditable on each call; with the current flags this is 8.
   ''' </summary>
   Public ReadOnly Property NumUserParms() As Int32
      Get
         Dim nNumParms As Int32 = 0
         For nLoop As Int32 = 0 To UBound(mabParmIsEditable)
            If mabParmIsEditable(nLoop) = True Then nNumParms += 1
         Next
         Return nNumParms
      End Get
   End Property

   Public Overloads Overrides ReadOnly Property ParameterEditable(ByVal nIndex As Int32) As Boolean
      Get
         ' Any index outside the flag array, negatives included, reports not editable instead of
         ' throwing.
         If nIndex < 0 Or nIndex >= mabParmIsEditable.Length Then Return False Else Return mabParmIsEditable(nIndex)
      End Get
   End Property

   ''' <summary>
   ''' Runs the scan over nStartRec to nEndRec after seeding it with atResults, then returns
   ''' GetResults of the recorded patterns.
   ''' </summary>
   Public Overrides Function FindPatterns(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicatorLib As EldeLin.CIndicatorLibBase, ByVal atResults() As EldeLin.CPatternBase.TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As EldeLin.CPatternBase.TypePatternResult()
      Dim slPatternData, slFormingData As New SortedList()
      Dim atReturn() As EldeLin.CPatternBase.TypePatternResult = Nothing

      ' Four or fewer records return Nothing without scanning.
      If oDP.NumRec <= 4 Then Return Nothing

      RunPatterns(nStartRec, nEndRec, oDP, oIndicatorLib, Nothing, atResults, slPatternData, slFormingData)

      atReturn = GetResults(slPatternData)

      Return atReturn
   End Function

   ''' <summary>
   ''' Scans every record with no prior results and returns pattern data for all recorded lines.
   ''' </summary>
   Public Overrides Function FindAllPatterns(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicatorLib As EldeLin.CIndicatorLibBase) As EldeLin.CPatternBase.TypePatternData()
      Dim slPatternData, slFormingData As New SortedList()
      Dim atReturn() As EldeLin.CPatternBase.TypePatternData = Nothing

      If oDP.NumRec <= 4 Then Return Nothing
      RunPatterns(0, oDP.NumRec - 1, oDP, oIndicatorLib, Nothing, Nothing, slPatternData, slFormingData)
      atReturn = GetData(slPatternData)

      Return atReturn
   End Function

   ''' <summary>
   ''' Scans all records and draws one line set per recorded pattern, spanning each key's start and
   ''' end records.
   ''' </summary>
   Public Overrides Sub PlotAllPatterns(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicatorLib As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
      Dim slPatternData, slFormingData As New SortedList()
      Dim dKey As DictionaryEntry
      Dim oBlob As CBlob
      Dim oLines As New CMultiLines
      Dim tPattern As modCommonPattern.structPatterns
      Dim afRange(1)() As Single

      RunPatterns(0, oDP.NumRec - 1, oDP, oIndicatorLib, oPlot, Nothing, slPatternData, slFormingData)
      afRange(0) = oDP.ArrLow
      afRange(1) = oDP.ArrHigh

      ' Each entry's blob supplies price and ATR, while its direction and type choose the colour
      ' index.
      For Each dKey In slPatternData
         tPattern = CType(dKey.Value, structPatterns)
         oBlob = CType(tPattern.oBlob, CBlob)
         DrawPatternLines(oBlob, tPattern.tKey.nStartRec, tPattern.tKey.nEndRec, tPattern.nDirection, tPattern.tKey.nType, oLines, oDP)
      Next
      oLines.PlotPriceMultiLine(manLineColor, manLineStyle, manLineWidth, oPlot)
   End Sub

   ''' <summary>
   ''' Redraws one stored result by decoding its blob instead of rescanning the data.
   ''' </summary>
   Public Overrides Sub PlotSpecificPattern(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicatorLib As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal tResult As EldeLin.CPatternBase.TypePatternResult, ByVal nStartRec As Integer, ByVal nEndRec As Integer)
      Dim oLines As New CMultiLines
      Dim oBlob As CPatternSupportResistance.CBlob
      Dim afRange(1)() As Single
      Dim nStartIndex As Integer

      afRange(0) = oDP.ArrLow
      afRange(1) = oDP.ArrHigh

      'Find start index in the original array based on Form Date
      nStartIndex = oDP.FindRecordByDate(tResult.dFormDate)
      ' Stops when the form date is not among the loaded records.
      If nStartIndex < 0 Then Exit Sub

      ' These two fields are loaded here because DrawPatternLines reads mbDrawATRBand, which is
      ' otherwise set only by RunPatterns.
      mfATRMultiplier = mafParamValue(enuPARMS.enuParmATRMultiplier)
      mbDrawATRBand = mafParamValue(enuPARMS.enuParmDrawATRBand) <> 0

      oBlob = CPatternSupportResistance.CBlob.DecodeBlob(tResult.anBlobData, nStartIndex, mfATRMultiplier, oDP)
      ' A blob that reported a decode error is not drawn.
      If oBlob.bHasError Then Exit Sub
      DrawPatternLines(oBlob, nStartRec, nEndRec, tResult.nDirection, tResult.nType, oLines, oDP)
      oLines.PlotPriceMultiLine(manLineColor, manLineStyle, manLineWidth, oPlot)
   End Sub

   ''' <summary>
   ''' Adds one horizontal line at the blob price from nStartRec to nEndRec and, with the band
   ''' option on, two more at that price plus and minus the stored ATR. The line type indexes the
   ''' display arrays: formed patterns use the direction mapped by CTrendline.SignToData, anything
   ''' else uses the forming index.
   ''' </summary>
   Private Sub DrawPatternLines(ByVal oBlob As CPatternSupportResistance.CBlob, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nDirection As EldeLin.CPatternBase.enuSignalSign, ByVal nType As EldeLin.CPatternBase.enuPatternType, ByRef oLines As CMultiLines, ByVal oDP As EldeLin.CNSDPBase)
      Dim afRange(1)() As Single
      Dim nLineType As Int16          'Don't change index 1,2 to enum, they are reversed in GUI!

      afRange(0) = oDP.ArrLow
      afRange(1) = oDP.ArrHigh

      If nType = EldeLin.CPatternBase.enuPatternType.enuPatternFormed Then
         nLineType = CType(CTrendline.SignToData(nDirection), Int16)    '1 = Up, 0 = Down
      Else
         nLineType = nFORMINGLINE                       '2 = Forming
      End If

      'Add support / resistance line
      oLines.AddNewLine(nStartRec, oBlob.fLinePrice, nEndRec, oBlob.fLinePrice, nLineType, EldeLin.enuBoxStyle.enuBoxStyleNone, oDP)
      ' The band offset is the blob's fATR, already scaled by the ATR multiplier when the line was
      ' created; price 100 with fATR 0.5 adds lines at 100.5 and 99.5.
      If mbDrawATRBand Then
         oLines.AddNewLine(nStartRec, oBlob.fLinePrice + oBlob.fATR, nEndRec, oBlob.fLinePrice + oBlob.fATR, nATRBAND, EldeLin.enuBoxStyle.enuBoxStyleNone, oDP)
         oLines.AddNewLine(nStartRec, oBlob.fLinePrice - oBlob.fATR, nEndRec, oBlob.fLinePrice - oBlob.fATR, nATRBAND, EldeLin.enuBoxStyle.enuBoxStyleNone, oDP)
      End If
   End Sub

   ''' <summary>
   ''' Maps the two-letter code parsed from a key to text; codes are the side letter from DumpBreak
   ''' or DumpReversal (S support, R resistance) plus B for break or R for reversal. Any other code,
   ''' such as FORMING, is returned unchanged.
   ''' </summary>
   Public Overloads Overrides ReadOnly Property PatternDescription(ByVal sKey As String) As String
      Get
         Dim sReturn As String
         Dim sCode, sSlope, sTimeframe As String
         Dim sTerm As String

         ParseThePatternKey(sKey, sTerm, sCode, sSlope, sTimeframe)

         Select Case sCode
            Case "SB"
               sReturn = "Support Break (" & sTimeframe & ")"
            Case "SR"
               sReturn = "Support Reversal (" & sTimeframe & ")"
            Case "RB"
               sReturn = "Resistance Break (" & sTimeframe & ")"
            Case "RR"
               sReturn = "Resistance Reversal (" & sTimeframe & ")"
            Case Else
               sReturn = sCode
         End Select

         Return sReturn
      End Get
   End Property

   Public Overrides Function PatternDescriptionFromCode(ByVal sCode As String) As String
      Return "Dummy Description"
   End Function

   Public Overrides Function GetAllPatternCodes() As String()
      Dim asCodes(0) As String

      'Not used
      asCodes(0) = "All"

      Return asCodes
   End Function

   Public Overrides Function GetPatternCodeFromKey(ByVal sKey As String) As String
      Debug.Assert(False, "GetPatternCodeFromKey has not been implemented yet!")
      Return sKey
   End Function

   Public Overrides Function CalculateSystemMeasurements(ByVal lStartRec As Int32, ByVal lEndRec As Int32, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal nIndex As Int32) As Single()
      Return Nothing
   End Function

#Region " Private Functions "

   ''' <summary>
   ''' Shared driver for all scans: overwrites the parameter fields from mafParamValue, builds
   ''' trendline data with a 14-bar ATR, seeds the lists from prior results, then runs
   ''' PatternSupportResistance once per selected pivot term. slPatternData collects recorded
   ''' patterns across all terms, while forming lines rebuilt from results go only to the term they
   ''' belong to.
   ''' </summary>
   Private Sub RunPatterns(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicatorLib As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.IOTSystemPlot, ByVal atResults() As EldeLin.CPatternBase.TypePatternResult, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList)
      Dim oData As CTrendline.structData
      Dim nTerm As Int32
      Dim slCurrentFormingData As New SortedList()

      ' Every run overwrites these fields, so later drawing uses the values from the latest run.
      mnPivotTerm = CType(mafParamValue(enuPARMS.enuParmPivotTerm), CTrendline.enuPivotTerms)
      mnFindReversals = CType(mafParamValue(enuPARMS.enuParmFindReversals), CTrendline.enuExtendStop)
      mfATRMultiplier = mafParamValue(enuPARMS.enuParmATRMultiplier)
      mfCorrelationCoeff = mafParamValue(enuPARMS.enuParmCorrelationCoeff)
      mnMinLength = CInt(mafParamValue(enuPARMS.enuParmMinLength))
      mnMaxLength = CInt(mafParamValue(enuPARMS.enuParmMaxLength))
      mbAllowOnePivotBreak = mafParamValue(enuPARMS.enuParmAllowOnePivotBreak) <> 0
      mbDrawATRBand = (mafParamValue(enuPARMS.enuParmDrawATRBand) <> 0)
      nPatternsToReturn = CType(mafParamValue(enuPARMS.enuParmPatterns), modCommonPattern.enuPatterns)

      oData = New CTrendline.structData(oDP.ArrLow, oDP.ArrHigh, oDP.ArrClose, oDP, False)
      ' This ATR feeds every band width and visibility distance through afATR.
      oData.InitAverageTrueRange(14, oIndicatorLib)

      'Rebuild Patterns From ResultsArray
      If RebuildPatterns(atResults, slPatternData, slFormingData, oData) Then
         ' When any prior result fails to rebuild, both lists are replaced with empty ones and the
         ' scan starts from nothing, so a partial rebuild is not mixed with new results.
         atResults = Nothing
         slPatternData = New SortedList
         slFormingData = New SortedList
      End If

      ' Now run for each of the pivot terms, only forming lines need to be copied 
      nTerm = 4
      ' nTerm walks 4, 2, 1 while nTermLimit walks 2, 1, 0, so bit 4 selects term 2 and bit 1
      ' selects term 0; a mask of 6 scans terms 2 and 1 and skips 0.
      For nTermLimit As Int32 = 2 To 0 Step -1
         If (CInt(mnPivotTerm) And nTerm) <> 0 Then
            oData.InitPivotPoints(CType(nTermLimit, EldeLin.enuTerm), oIndicatorLib)
            'Create New List of forming lines - Only of the needed term
            For Each dKey As DictionaryEntry In slFormingData
               Dim tPattern As modCommonPattern.structPatterns = CType(dKey.Value, modCommonPattern.structPatterns)
               Dim oBlob As CBlob = CType(tPattern.oBlob, CBlob)
               ' Only forming lines whose blob term matches the term just loaded are passed in, so
               ' each line is checked against its own term's pivots.
               If oBlob.nPivotTerm = oData.nPivotTerm Then
                  slCurrentFormingData.Add(dKey.Key, dKey.Value)
               End If
            Next

            ' Lines still forming after the last bar are recorded into slPatternData by
            ' PatternSupportResistance; the working list is then cleared for the next term.
            PatternSupportResistance(nStartRec, nEndRec, oData, slPatternData, slCurrentFormingData)
            slCurrentFormingData.Clear()
         End If

         nTerm >>= 1
      Next
      slPatternData.TrimToSize()    ' Saves memory if there are large unused places in the sorted list
   End Sub

   'Find all support and resistance lines
   Private Sub PatternSupportResistance(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oTLData As CTrendline.structData, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList)
      ' Per bar, first starts any new lines, then tests every forming line from the end of the
      ' list back. anFirstPivot holds, per side, the earliest start record among forming lines;
      ' FindNewLines uses it as the limit for where new lines may start, so it has to be updated
      ' whenever such a line is removed.
      Dim anFirstPivot(1) As Int32             'First pivot for high / low series
      Dim atCutoff(1) As structCutoff          'Cutoff values are on the stack to reduce trips to the Heap

      ' Seeded from the forming lines passed in; a side with none gets NumRec - 1.
      anFirstPivot = FindFirstPivot(oTLData, slFormingData)     'Need to set the first pivot to look at

      For nBar As Int32 = nStartRec To nEndRec
         FindNewLines(nBar, oTLData, anFirstPivot, slFormingData, atCutoff)
         'Now reverse the list and check each line as there is a chance that a line was broken out of order
         ' going from the back of the list first, we can be sure that all lines found in a prior loop
         ' come first and that no new lines will be found.
         For nLoop As Int32 = slFormingData.Count - 1 To 0 Step -1
            Dim tPattern As modCommonPattern.structPatterns = CType(slFormingData.GetByIndex(nLoop), modCommonPattern.structPatterns)
            Dim tBlob As CBlob = CType(tPattern.oBlob, CBlob)
            ' Look-back test: the line is dropped when any of the N bars before its start has a
            ' higher high (resistance) or a lower low (support) than the start bar. With N = 20
            ' and a start at bar 50, bars 30 to 49 are checked; N = 0 checks nothing.
            Dim bContinueTest As Boolean = True

            'Make sure no other points exceed this one before this point
            For nLoop2 As Int32 = Math.Max(0, tPattern.tKey.nStartRec - CInt(ParameterValue(enuPARMS.enuParmHLOverNPeriods))) To tPattern.tKey.nStartRec - 1
               If tBlob.nDataSelection = CTrendline.enuDataSelection.High Then
                  If oTLData.oDP.High(nLoop2) > oTLData.oDP.High(tPattern.tKey.nStartRec) Then
                     bContinueTest = False
                     Exit For
                  End If
               ElseIf tBlob.nDataSelection = CTrendline.enuDataSelection.Low Then
                  If oTLData.oDP.Low(nLoop2) < oTLData.oDP.Low(tPattern.tKey.nStartRec) Then
                     bContinueTest = False
                     Exit For
                  End If
               End If
            Next

            ' OrElse is used, so ProcessLine runs only for lines that pass the look-back test. No
            ' break or reversal is recorded for a line that the look-back test has just rejected.
            If bContinueTest = False OrElse ProcessLine(nBar, oTLData, tPattern, slPatternData, slFormingData) Then
               ' Removing by index works because the loop runs backward, so removing entry nLoop
               ' does not shift the entries still to be visited.
               slFormingData.RemoveAt(nLoop)
               tBlob = CType(tPattern.oBlob, CBlob)
               'If we removed the pattern with the earliest high / low, then find the next one
               If anFirstPivot(tBlob.nDataSelection) = tPattern.tKey.nStartRec Then
                  anFirstPivot(tBlob.nDataSelection) = FindFirstPivot(oTLData, slFormingData)(tBlob.nDataSelection)
               End If
            End If
         Next
      Next

      'Any lines that are left at the end must be dumped gradually
      For nLoop As Int32 = slFormingData.Count - 1 To 0 Step -1
         Dim tPattern As modCommonPattern.structPatterns = CType(slFormingData.GetByIndex(nLoop), modCommonPattern.structPatterns)

         ' Each line still forming after the last scanned bar is recorded as forming up to the
         ' last record, with no direction; its FORMING code sets no break type in DumpPattern.
         tPattern.tKey.nEndRec = oTLData.NumRec - 1
         tPattern.tKey.nType = EldeLin.CPatternBase.enuPatternType.enuPatternForming
         tPattern.nDirection = EldeLin.CPatternBase.enuSignalSign.enuNone
         DumpPattern("FORMING", tPattern, oTLData, slPatternData)
      Next
   End Sub

   ''' <summary>
   ''' For each side, low then high, starts forming lines once the current bar has moved at least
   ''' the visibility distance from the reference pivot. It walks back through the pivot table from
   ''' that pivot, creating a line at each pivot that lies before the side's earliest existing line
   ''' and is at least as extreme as the cutoff. The walk ends when a pivot is no longer the
   ''' visibility distance from the bar, or the table runs out.
   ''' </summary>
   Private Sub FindNewLines(ByVal nBar As Int32, ByVal oTLData As CTrendline.structData, ByRef anFirstPivot() As Int32, ByRef slFormingData As SortedList, ByRef atCutoff() As structCutoff)

      For nDataSelection As Int32 = 0 To 1
         Dim nPivot As Int32
         Dim anPivotIndex() As Int32
         Dim afData() As Single
         Dim fCutoff, fATR, fHL, fCompareHL, fPossibleNewHL, fNewHL, fLinePrice As Single
         Dim nDataSign, nFirstInListPivot, nNumPivots As Int32

         ' The reference pivot is the earlier of the side's earliest forming line and the latest
         ' pivot known at this bar; a negative value means there is no pivot yet.
         nPivot = Math.Min(anFirstPivot(nDataSelection), oTLData.Pivots.PivotFoundAt(nDataSelection)(nBar))
         'No new lines could possibly be started
         If nPivot < 0 Then Continue For

         afData = oTLData.ArrData(nDataSelection)
         fCompareHL = afData(nPivot)
         fPossibleNewHL = afData(nBar)
         nDataSign = CTrendline.MakeSign(nDataSelection)
         fATR = oTLData.afATR(nBar) * mfATRMultiplier
         mfVisibilityMultiplier = CSng(10 * (1 - (mfCorrelationCoeff ^ 2)))
         ' Example: ATR 2.0, multiplier 0.25 and coefficient 0.85 give fATR 0.5, multiplier 2.775
         ' and a visibility distance of 1.3875, signed by nDataSign so one test serves both sides.
         fHL = fATR * mfVisibilityMultiplier * nDataSign
         fNewHL = fPossibleNewHL + fHL

         'Make sure price is past visibility to start a new line
         If (fCompareHL - fNewHL) * nDataSign <= 0 Then
            anPivotIndex = oTLData.Pivots.PivotIndex(nDataSelection)
            ' The cutoff is the most extreme price since the latest pivot, as found by
            ' CutoffLevel; a pivot must reach at least that level to start a line.
            fCutoff = CutoffLevel(nBar, oTLData.Pivots.PivotFoundAt(nDataSelection)(nBar), afData, oTLData, nDataSelection, atCutoff)
            'Loop through each pivot starting at most recent until cutoff reached
            nFirstInListPivot = anFirstPivot(nDataSelection)
            While (fCompareHL - fNewHL) * nDataSign <= 0
               Dim nIndex As Integer

               nIndex = anPivotIndex(nPivot)
               ' nPivot < nFirstInListPivot keeps new lines before any existing line on this side;
               ' the >= in the cutoff test lets a pivot equal to the cutoff still qualify.
               If nPivot < nFirstInListPivot AndAlso (fCompareHL - fCutoff) * nDataSign >= 0 Then  '>= 0 in order to find pivots at same low
                  Dim tBlob As CBlob
                  Dim tPattern As modCommonPattern.structPatterns

                  'Look for other pivots at the same level;
                  '   Any pivots at the same level are considered the same line
                  ' If a pivot is found higher then it is used as the starting point of the search and the
                  '   line is extended further as it is now effectively another one
                  FindSameLevelPivots(nDataSelection, fATR, oTLData, nPivot, nNumPivots, fLinePrice)
                  ' FindSameLevelPivots may have moved nPivot to the last same-level pivot it
                  ' accepted; that pivot becomes the line's start and the side's earliest start.
                  anFirstPivot(nDataSelection) = nPivot
                  tBlob = New CBlob
                  tPattern.oBlob = tBlob
                  tBlob.fATR = fATR
                  tBlob.fLinePrice = fLinePrice
                  tBlob.nDataSelection = CType(nDataSelection, CTrendline.enuDataSelection)
                  tBlob.nDataSign = nDataSign
                  tBlob.nNumPivots = nNumPivots
                  tBlob.nPivotTerm = oTLData.nPivotTerm
                  tPattern.tKey.nStartRec = nPivot
                  tPattern.tKey.nType = EldeLin.CPatternBase.enuPatternType.enuPatternForming       'Forming or Breaking Pattern
                  tPattern.nFormRec = nBar
                  ' A line whose key is already in the list is not added a second time.
                  If Not slFormingData.Contains(tPattern.tKey) Then slFormingData.Add(tPattern.tKey, tPattern)
                  ' Moving the cutoff to this pivot's price means later pivots in the walk start
                  ' lines only if they are at least as extreme.
                  fCutoff = fCompareHL
               End If

               'Go to next pivot in list, if anPivotIndex(nPivot) is 0 then there are no more pivots so quit
               nIndex = oTLData.Pivots.PivotIndex(nDataSelection)(nPivot) - 1
               ' Because nPivot may have been moved by FindSameLevelPivots, stepping from its
               ' index also skips the pivots already grouped into this line.
               If nIndex < 0 Then Exit While
               nPivot = oTLData.Pivots.TablePivots(nDataSelection)(nIndex)
               fCompareHL = afData(nPivot)
            End While
         End If
      Next
   End Sub

   ''' <summary>
   ''' Returns the most extreme value of afData, in the direction given by nDataSign, from nPivot
   ''' through nBar, starting from the pivot's own value. Results are cached per side in atCutoff,
   ''' so later calls with the same pivot scan only bars after the previous nBar. With values 10,
   ''' 12, 11 after a pivot at 9, on the side where higher counts as more extreme, the cutoff ends
   ''' at 12.
   ''' </summary>
   Private Function CutoffLevel(ByVal nBar As Int32, ByVal nPivot As Int32, ByVal afData() As Single, ByVal oTLData As CTrendline.structData, ByVal nDataSelection As Int32, ByRef atCutoff() As structCutoff) As Single
      Dim nLoop, nDataSign, nStart As Int32
      Dim tCutoff As structCutoff

      nDataSign = CTrendline.MakeSign(nDataSelection)
      tCutoff = atCutoff(nDataSelection)
      ' Same pivot as the last call: carry on from the bar after the last one scanned, keeping the
      ' stored extreme.
      If tCutoff.nPivot = nPivot Then
         nStart = tCutoff.nLastBar + 1
      Else
         nStart = nPivot + 1
         tCutoff.fCutoff = afData(nPivot)
         tCutoff.nPivot = nPivot
      End If

      For nLoop = nStart To nBar
         If (tCutoff.fCutoff - afData(nLoop)) * nDataSign < 0 Then tCutoff.fCutoff = afData(nLoop)
      Next
      tCutoff.nLastBar = nBar
      atCutoff(nDataSelection) = tCutoff

      Return tCutoff.fCutoff
   End Function

   ''' <summary>
   ''' Checks one forming line against bar nBar and returns True when the line should leave the
   ''' forming list: on a close beyond the band's far edge (a break, recorded when allowed), or when
   ''' price moves the visibility distance away or the line grows past the maximum length (expired,
   ''' not recorded). A bar reaching the band marks the line in band, and the first bar back outside
   ''' records a reversal while the line stays forming.
   ''' </summary>
   Private Function ProcessLine(ByVal nBar As Int32, ByVal oTLData As CTrendline.structData, ByVal tPattern As modCommonPattern.structPatterns, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList) As Boolean
      Dim fPrice, fClose, fATR, fVisibility As Single
      Dim tBlob As CBlob

      tBlob = CType(tPattern.oBlob, CBlob)
      fPrice = oTLData.ArrData(tBlob.nDataSelection)(nBar)
      fClose = oTLData.ArrClose(nBar)
      fATR = tBlob.fATR * tBlob.nDataSign
      mfVisibilityMultiplier = CSng(10 * (1 - (mfCorrelationCoeff ^ 2)))
      fVisibility = tBlob.fATR * mfVisibilityMultiplier * tBlob.nDataSign

      If (fPrice - (tBlob.fLinePrice - fATR)) * tBlob.nDataSign >= 0 Then
         ' bInBand lives in the CBlob object, so it carries over to the next bar's check of this
         ' line.
         tBlob.bInBand = True
      ElseIf tBlob.bInBand Then
         'Just Fell Out of Band - Dump a Reversal Point Just Past the line
         DumpReversal(nBar, tPattern, oTLData, slPatternData)
         tPattern.tKey.nType = EldeLin.CPatternBase.enuPatternType.enuPatternForming       'Forming or Breaking Pattern
         tBlob.bInBand = False
      End If

      If (fClose - (tBlob.fLinePrice + fATR)) * tBlob.nDataSign > 0 Then
         'tBlob is the break line
         If tBlob.nNumPivots >= 2 OrElse mbAllowOnePivotBreak Then
            ' Single-pivot lines are left unrecorded unless one-pivot breaks are allowed; either
            ' way the line leaves the forming list.
            DumpBreak(nBar, tPattern, oTLData, slPatternData)
         End If
         Return True
      Else
         'Store Position LastBar so line can be deleted if max length is exceeded
         If (fPrice - (tBlob.fLinePrice - fVisibility)) * tBlob.nDataSign < 0 OrElse nBar - tPattern.tKey.nStartRec > mnMaxLength Then
            ' An expired line ends on the bar before this one; nothing here records it, and the
            ' caller simply removes it from the forming list.
            tPattern.tKey.nEndRec = nBar - 1
            tPattern.nDirection = EldeLin.CPatternBase.enuSignalSign.enuNone
            tPattern.tKey.nType = EldeLin.CPatternBase.enuPatternType.enuPatternExpired
            Return True
         End If
      End If

      Return False
   End Function

   ''' <summary>
   ''' Returns, for side index 0 and 1, the smallest start record among the forming lines on that
   ''' side, or NumRec - 1 when that side has none.
   ''' </summary>
   Private Function FindFirstPivot(ByVal oTLData As CTrendline.structData, ByRef slFormingData As SortedList) As Int32()
      Dim nRec(1) As Int32

      nRec(0) = oTLData.NumRec - 1
      nRec(1) = oTLData.NumRec - 1
      For Each dKey As DictionaryEntry In slFormingData
         Dim tPattern As modCommonPattern.structPatterns = CType(dKey.Value, modCommonPattern.structPatterns)
         Dim tBlob As CBlob = CType(tPattern.oBlob, CBlob)

         If tPattern.tKey.nStartRec < nRec(tBlob.nDataSelection) Then nRec(tBlob.nDataSelection) = tPattern.tKey.nStartRec
      Next

      Return nRec
   End Function

   ''' <summary>
   ''' Groups pivots near nPivot's price into one line. Starting at the table entry before nPivot's
   ''' and moving toward index 0, each pivot within fATR of the first pivot's price is counted,
   ''' added to the average line price, and becomes the new nPivot.
   ''' </summary>
   Private Sub FindSameLevelPivots(ByVal nDataSelection As Int32, ByVal fATR As Single, ByVal oTLData As CTrendline.structData, ByRef nPivot As Int32, ByRef nNumPivots As Int32, ByRef fLinePrice As Single)
      Dim anPivotIndex() As Int32
      Dim anPivots() As Int32
      Dim afData() As Single
      Dim nIndex, nDataSign As Int32
      Dim fHigh, fLow, fHL, fHLPivot As Single

      afData = oTLData.ArrData(nDataSelection)
      anPivotIndex = oTLData.Pivots.PivotIndex(nDataSelection)
      anPivots = oTLData.Pivots.TablePivots(nDataSelection)

      nIndex = anPivotIndex(nPivot) - 1            'Look at more recent pivot in time then the first one found

      nDataSign = CTrendline.MakeSign(nDataSelection)
      ' The band around the first pivot stays fixed while the average moves: pivot 100 with fATR
      ' 0.5 gives 99.5 to 100.5, and further pivots at 100.2 and 99.8 give 3 pivots and a line
      ' price of 100.0.
      fHigh = afData(nPivot) + (fATR * nDataSign)
      fLow = afData(nPivot) - (fATR * nDataSign)
      fHL = afData(nPivot)
      nNumPivots = 1
      fLinePrice = fHL
      While nIndex >= 0
         fHLPivot = afData(anPivots(nIndex))
         ' A pivot past the band's far edge ends the group, even if later table entries would fall
         ' inside the band.
         If (fHLPivot - fHigh) * nDataSign > 0 Then Exit While    'Stop looking if higher pivot found
         ' A pivot short of the band's near edge is ignored but does not stop the walk.
         If (fHLPivot - fLow) * nDataSign >= 0 Then
            'Pivot is at the same level as the last pivot
            nPivot = anPivots(nIndex)
            nNumPivots += 1
            fHL += afData(nPivot)
            fLinePrice = CSng(fHL / nNumPivots)
         End If
         nIndex -= 1
      End While
   End Sub

   ''' <summary>
   ''' Records a reversal of the line at nEndRec: code S or R by side plus R, direction opposite to
   ''' the side's sign, and form and end records set to this bar before DumpPattern.
   ''' </summary>
   Private Sub DumpReversal(ByVal nEndRec As Int32, ByRef tPattern As modCommonPattern.structPatterns, ByVal oTLData As CTrendline.structData, ByRef slPatternData As SortedList)
      Dim tBlob As CBlob
      Dim sPatternCode As String
      Dim asCodes() As String = {"S", "R"}

      tBlob = CType(tPattern.oBlob, CBlob)
      ' Side 0 (low) gives support and side 1 (high) gives resistance, matching the codes
      ' PatternDescription expects.
      sPatternCode = asCodes(tBlob.nDataSelection) & "R"

      If tPattern.nFormRec < nEndRec Then
         tPattern.tKey.nEndRec = nEndRec - 1
         tPattern.nDirection = EldeLin.CPatternBase.enuSignalSign.enuNone
         tPattern.tKey.nType = EldeLin.CPatternBase.enuPatternType.enuPatternExpired
      End If

      tPattern.nFormRec = nEndRec
      tPattern.tKey.nEndRec = nEndRec
      tPattern.nDirection = CType(-tBlob.nDataSign, EldeLin.CPatternBase.enuSignalSign)
      tPattern.tKey.nType = EldeLin.CPatternBase.enuPatternType.enuPatternFormed

      DumpPattern(sPatternCode, tPattern, oTLData, slPatternData)
   End Sub

   ''' <summary>
   ''' Works like DumpReversal but with suffix B and direction equal to the side's sign, so a break
   ''' and a reversal of one line carry opposite directions.
   ''' </summary>
   Private Sub DumpBreak(ByVal nEndRec As Int32, ByRef tPattern As modCommonPattern.structPatterns, ByVal oTLData As CTrendline.structData, ByRef slPatternData As SortedList)
      Dim tBlob As CBlob
      Dim sPatternCode As String
      Dim asCodes() As String = {"S", "R"}

      tBlob = CType(tPattern.oBlob, CBlob)
      sPatternCode = asCodes(tBlob.nDataSelection) & "B"

      If tPattern.nFormRec < nEndRec Then
         tPattern.tKey.nEndRec = nEndRec - 1
         tPattern.nDirection = EldeLin.CPatternBase.enuSignalSign.enuNone
         tPattern.tKey.nType = EldeLin.CPatternBase.enuPatternType.enuPatternExpired
      End If

      tPattern.nFormRec = nEndRec
      tPattern.tKey.nEndRec = nEndRec
      tPattern.nDirection = CType(tBlob.nDataSign, EldeLin.CPatternBase.enuSignalSign)
      tPattern.tKey.nType = EldeLin.CPatternBase.enuPatternType.enuPatternFormed

      DumpPattern(sPatternCode, tPattern, oTLData, slPatternData)
   End Sub

   ''' <summary>
   ''' Completes a pattern record and passes it to AddNewPattern only if its key is not yet in
   ''' slPatternData. A key already present, including one rebuilt from prior results, keeps its
   ''' first record. The break-type setting decides whether reversals or breaks are kept.
   ''' </summary>
   Private Sub DumpPattern(ByVal sPatternCode As String, ByRef tPattern As modCommonPattern.structPatterns, ByVal oTLData As CTrendline.structData, ByRef slPatternData As SortedList)
      Dim tBlob As CBlob
      Dim afMeas(enuMEAS.enuNumMeasurements - 1) As Single

      tBlob = CType(tPattern.oBlob, CBlob)

      'Create Blob only once, as it is expensive
      If slPatternData.Contains(tPattern.tKey) = False Then
         'Add the length and time codes to the code, then pass to the fuction to add the pattern 
         tPattern.sSlopeCode = LengthDescriptor(tPattern.tKey.nEndRec - tPattern.tKey.nStartRec)
         ' The time code is the pivot count, capped as 5+ from five pivots up; 3 pivots give 3 and
         ' 7 give 5+.
         tPattern.sTimeCode = CStr(IIf(tBlob.nNumPivots >= 5, "5+", tBlob.nNumPivots))
         tPattern.sPatternCode = sPatternCode
         tPattern.nTerm = oTLData.nPivotTerm
         ' The key and description are built from term, code, length descriptor and pivot code, so
         ' PatternDescription can later parse them back.
         tPattern.sPatternKey = MakePatternKey(tPattern.nTerm, tPattern.sPatternCode, tPattern.sSlopeCode, tPattern.sTimeCode)
         tPattern.sDescription = PatternDescription(tPattern.sPatternKey)
         tPattern.sPatternName = msName

         'Note:  If mnFindReversals = enuStopAtBreak then measure for breaking lines - even if pattern is reversal
         'Note:  If mnFindReversals = enuStopAtBounce then measure for reversal lines - even if pattern is break
         If sPatternCode = "SR" OrElse sPatternCode = "RR" Then
            ' Reversals are not recorded when the break-type setting is StopAtBreak, and breaks
            ' are not recorded when it is StopAtBounce; FORMING records match neither branch and
            ' keep a break type of 0.
            afMeas(enuMEAS.Break_Type) = -1
            If mnFindReversals = CTrendline.enuExtendStop.StopAtBreak Then Exit Sub
         ElseIf sPatternCode = "SB" OrElse sPatternCode = "RB" Then
            afMeas(enuMEAS.Break_Type) = 1
            If mnFindReversals = CTrendline.enuExtendStop.StopAtBounce Then Exit Sub
         End If
         afMeas(enuMEAS.Num_Pivots) = tBlob.nNumPivots
         afMeas(enuMEAS.Pivot_Term) = CType(oTLData.nPivotTerm, Int32)
         afMeas(enuMEAS.Length) = tPattern.tKey.nEndRec - tPattern.tKey.nStartRec
         tPattern.afMeasurments = afMeas
         ' The blob bytes keep line price, ATR and flags so that PlotSpecificPattern and
         ' RebuildPatterns can restore the line without rescanning.
         tPattern.anBlobData = tBlob.EncodeBlob(tPattern.tKey.nStartRec, tPattern.tKey.nEndRec)
         AddNewPattern(tPattern, slPatternData, oTLData.oDP, nPatternsToReturn)
      End If
   End Sub

   'Take Past patterns and rebuild into the two lists
   Private Function RebuildPatterns(ByVal atResults() As EldeLin.CPatternBase.TypePatternResult, ByRef slPatternData As SortedList, ByRef slFormingData As SortedList, ByVal oData As CTrendline.structData) As Boolean
      ' Turns prior results back into pattern records, decoding each blob, and files forming ones
      ' into slFormingData and all others into slPatternData, skipping duplicate keys. Returns
      ' True if any result or blob reported an error, which makes RunPatterns discard both lists;
      ' with no results it returns False.
      Dim bHasErrors As Boolean
      Dim oRPattern As modCommonPattern.structPatterns

      If atResults Is Nothing Then Return False

      mfATRMultiplier = mafParamValue(enuPARMS.enuParmATRMultiplier)

      For nLoop As Integer = 0 To atResults.Length - 1
         ' Errors accumulate with Or, so one failure anywhere makes the whole rebuild report
         ' failure.
         bHasErrors = bHasErrors Or oRPattern.RebuildPattern(atResults(nLoop), oData.oDP)

         'Note:  If there is an error then this does get created
         oRPattern.oBlob = CBlob.DecodeBlob(atResults(nLoop).anBlobData, oRPattern.nFormRec, mfATRMultiplier, oData.oDP)

         ' DecodeBlob returns Nothing when the form record is outside the data; such results are
         ' skipped without flagging an error.
         If Not oRPattern.oBlob Is Nothing Then
            bHasErrors = bHasErrors Or CType(oRPattern.oBlob, CBlob).bHasError
            oRPattern.RebuildPattern(atResults(nLoop), oData.oDP)
            If oRPattern.tKey.nType = EldeLin.CPatternBase.enuPatternType.enuPatternForming Then
               'Forming List
               If Not slFormingData.Contains(oRPattern.tKey) Then slFormingData.Add(oRPattern.tKey, oRPattern)
            Else
               'Pattern List
               If Not slPatternData.Contains(oRPattern.tKey) Then slPatternData.Add(oRPattern.tKey, oRPattern)
            End If
         End If
      Next
      Return bHasErrors
   End Function


#End Region

#Region " Private Class "

   ''' <summary>
   ''' Per-line state shared by reference between the forming list, ProcessLine and the recorded
   ''' pattern; EncodeBlob and DecodeBlob must handle the same fields in the same order and bit
   ''' widths.
   ''' </summary>
   Public Class CBlob
      Public nDataSelection As CTrendline.enuDataSelection      '0=Low   1=High
      ''' <summary>
      ''' Multiplying differences by this sign lets one comparison serve both sides; it is not
      ''' stored in the blob but recomputed from nDataSelection on decode.
      ''' </summary>
      Public nDataSign As Int32        'Need to find the next high if High is broken.
      Public bInBand As Boolean        'T/F In Band -- False = Not in band, No line broken
      Public nNumPivots As Int32       'Number of Pivots
      Public fLinePrice As Single      'Support / Resistance Price
      Public fATR As Single            'ATR used to Create Band
      Public nPivotTerm As EldeLin.enuTerm
      Public bHasError As Boolean      'Failed so use new version

      ''' <summary>
      ''' Packs side (1 bit), band flag (1 bit), pivot count (6 bits) and term (2 bits), then line
      ''' price and ATR as singles; any encoder error sets bHasError.
      ''' </summary>
      Public Function EncodeBlob(ByVal nStartRec As Int32, ByVal nEndRec As Int32) As Byte()
         Dim oBitEncode As New CBitEncoder
         Dim aByte() As Byte

         oBitEncode.OpenBitEncoder(8)
         'Terms are indexed so the term is saved as the index of the 3 points
         oBitEncode.Encode(1, CInt(nDataSelection))
         oBitEncode.Encode(1, bInBand)
         ' Six bits hold pivot counts from 0 to 63.
         oBitEncode.Encode(6, nNumPivots)
         oBitEncode.Encode(2, CInt(nPivotTerm))
         oBitEncode.Encode(fLinePrice)
         oBitEncode.Encode(fATR)

         aByte = oBitEncode.CloseBitEncoder

         bHasError = bHasError Or oBitEncode.HasError

         Return aByte
      End Function

      ''' <summary>
      ''' Reads the fields back in EncodeBlob's order. Returns Nothing when nFormRec is outside the
      ''' loaded records, and sets bHasError when the decoder reports a failure.
      ''' </summary>
      Public Shared Function DecodeBlob(ByVal aByte() As Byte, ByVal nFormRec As Int32, ByVal fATRMultiplier As Single, ByVal oDP As EldeLin.CNSDPBase) As CPatternSupportResistance.CBlob
         Dim oBitEncode As New CBitEncoder
         Dim oBlob As New CBlob

         If nFormRec < 0 Or nFormRec >= oDP.NumRec Then Return Nothing   'Date not present

         oBitEncode.OpenBitDecoder(aByte)

         'Terms are indexed so the term is saved as the index of the 3 points
         oBlob.nDataSelection = CType(oBitEncode.Decode(1, GetType(Int32)), CTrendline.enuDataSelection)
         oBlob.bInBand = CType(oBitEncode.Decode(1, GetType(Boolean)), Boolean)
         oBlob.nNumPivots = CType(oBitEncode.Decode(6, GetType(Int32)), Int32)
         oBlob.nPivotTerm = CType(oBitEncode.Decode(2, GetType(Int32)), EldeLin.enuTerm)
         oBlob.fLinePrice = CType(oBitEncode.Decode(GetType(Single)), Single)
         oBlob.fATR = CType(oBitEncode.Decode(GetType(Single)), Single)

         oBitEncode.CloseBitDecoder()
         oBlob.bHasError = oBlob.bHasError Or oBitEncode.HasError    'If Error Decoding then use new version
         oBlob.nDataSign = CTrendline.MakeSign(oBlob.nDataSelection)

         Return oBlob
      End Function
   End Class

#End Region
End Class
