' Builds a trading system that runs trendline pattern detection over a moving average of closing
' prices, where the user picks the kind of average. The constructor lays out one parameter list in
' this order: the simple-average parameters, the trendline user parameters, the support system
' parameters from PrepTLBParms, and a final "Type" enum. It hands that list and the plot line
' arrays to the base Initialize calls. CreateSignals and CreatePlot each copy the current user
' values into the helper indicator objects first, then compute the chosen average. They run
' RunSignals over it, apply FilterSignalsBySlope, and record the result, so each call repeats the
' whole pipeline. CreatePlot also draws the average and the signals over every record.
Imports System.Drawing
Imports System.Math
Imports EldeLin
Imports OSIndi

''' <summary>
''' The MA type is stored only as the last parameter, so every method reads it from the parameter at
''' the last index rather than from a field.
''' </summary>
Public Class CSystemMATLB
   Inherits CSystemBase

#Region " Localized Variables "

   ' Number of Indicator Specific Parameters, Lines and Plots
   Private mnSystemParms As Int32
   ''' <summary>
   ''' Set to the total parameter count minus the support system count, so it covers the indicator,
   ''' trendline and Type slots.
   ''' </summary>
   Private mnSystemLines As Int32

   ' Number of Support System Parameters, Lines and Plots
   Private mnNumSystemParms As Int32
   ''' <summary>
   ''' Filled by PrepTLBParms from the support system definition before any count in the constructor
   ''' is computed.
   ''' </summary>
   Private mnNumSystemLines As Int32

#End Region

#Region " Optimization Settings "

   ' Centered parms: Center on the Default, Low 25% and High 25% are Steps away, 4 Increments (Evens the Number)
   Private Const mfCENTER_VALUE As Single = 0
   ''' <summary>
   ''' These constants go to PrepTLBParms in the order center, lowest, highest, increment,
   ''' short-above, long-below, and set up the support system parameters that are later read as the
   ''' slope settings.
   ''' </summary>
   Private Const mfLOWEST_VALUE As Single = -5
   Private Const mfHIGHEST_VALUE As Single = 5
   Private Const mfINCREMENT_VALUE As Single = 1
   Private Const mfSHORT_ABOVE As Single = 0
   Private Const mfLONG_BELOW As Single = 0

#End Region

#Region " Local Variables "

   ''' <summary>
   ''' This simple average supplies the parameter and line layout for every MA type, and its length
   ''' parameter is the one length used whatever type is chosen.
   ''' </summary>
   Private moInd As New CSimpleMovAvg
   ''' <summary>
   ''' There is one indicator object per MA type; the Select Case in CreateSignals and CreatePlot
   ''' picks one of them so its Plot and settings match the computed values.
   ''' </summary>
   Private moIndExp As New CExpMovAvg
   Private moIndTriangular As New CTriangularMovingAverage
   Private moIndWeighted As New CWeightedMovAvg
   Private moIndZeroLag As New CZeroLagExpMovAvg
   ''' <summary>
   ''' Owns the trendline parameters and lines, which sit right after the indicator parameters in
   ''' the combined list.
   ''' </summary>
   Private moTrendlines As New CPatternTrendlines

#End Region

   ''' <summary>
   ''' The order of steps matters. PrepTLBParms must fill the system counts before the totals are
   ''' computed, and LoadParameters must run before the explicit overrides below, or those overrides
   ''' would not win.
   ''' </summary>
   Public Sub New()

      ' Pass basic info to the base class
      Dim abOptimize() As Boolean
      Dim abUseLimits() As Boolean
      Dim afHiLimit() As Single
      Dim afIncrement() As Single
      Dim afDefault() As Single
      Dim afStepValue() As Single
      Dim anListIndex() As Int32
      Dim anParamList()() As Int32
      Dim aoLineColor() As Color
      Dim aenLineStyle() As enuLineStyle
      Dim aoParamType() As enuParamType
      Dim asParamList()() As String
      Dim asLineName() As String
      Dim asParamName() As String
      Dim nNumLines As Int32
      Dim nNumParms As Int32
      Dim sDescription As String
      Dim sName As String
      Dim sID As String
      Dim mtLines As modTLBSystemUtils.structLines
      Dim mtParms As modTLBSystemUtils.structParms

      ' Localized Parms, Lines, Parameters, Plots and Trendlines
      PrepTLBParms(mfCENTER_VALUE, mfLOWEST_VALUE, mfHIGHEST_VALUE, mfINCREMENT_VALUE, mfSHORT_ABOVE, mfLONG_BELOW, mnNumSystemParms, mnNumSystemLines, mtParms, mtLines)

      ' Trendline Parameters can be edited here
      OverrideEditableParameters(moTrendlines)

      ' Calculate the number of parameters, lines and plots
      nNumParms = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms + 1
      ' The +1 on the parameter count reserves the last slot for the Type enum; lines get no extra
      ' slot.
      nNumLines = moInd.NumLines + moTrendlines.NumLines + mnNumSystemLines

      ' Allocate the arrays
      ReDim asParamName(0 To nNumParms - 1)
      ReDim aoParamType(0 To nNumParms - 1)
      ReDim afDefault(0 To nNumParms - 1)
      ReDim afIncrement(0 To nNumParms - 1)
      ReDim afHiLimit(0 To nNumParms - 1)
      ReDim abUseLimits(0 To nNumParms - 1)
      ReDim abOptimize(0 To nNumParms - 1)
      ReDim afStepValue(0 To nNumParms - 1)
      ReDim asParamList(0 To nNumParms - 1)
      ReDim anParamList(0 To nNumParms - 1)
      ReDim anListIndex(0 To nNumParms - 1)
      ReDim asLineName(0 To nNumLines - 1)
      ReDim aoLineColor(0 To nNumLines - 1)
      ReDim aenLineStyle(0 To nNumLines - 1)

      ' List of Ma Types
      Dim asTypeList As String() = _
                     {"Exponential", _
                      "Simple", _
                      "Triangular", _
                      "Weighted", _
                      "Zero Lag Exponential"}

      ' Position i here pairs with position i in asTypeList, so the name "Simple" at index 1 maps
      ' to enuSimple.
      Dim anTypeList As Int32() = _
                     {enuMAType.enuExponential, _
                      enuMAType.enuSimple, _
                      enuMAType.enuTriangular, _
                      enuMAType.enuWeighted, _
                      enuMAType.enuZeroLagExponential}

      anListIndex(nNumParms - 1) = 5 ' Standard ListIndex Magic Number

      ' Assign the translated system parameters (input from TLB) to the CORE variables
      anParamList(nNumParms - 1) = anTypeList
      asParamList(nNumParms - 1) = asTypeList
      ' For example, with 1 indicator parameter, 3 trendline parameters and 2 system parameters,
      ' nNumParms is 7 and this gives 5.
      mnSystemParms = nNumParms - mnNumSystemParms
      mnSystemLines = nNumLines - mnNumSystemLines

      ' Load the Simple MA parameters to the parameters/lines arrays
      LoadParameters(moInd, moTrendlines, nNumParms, asParamName, aoParamType, afDefault, afIncrement, afHiLimit, abUseLimits, abOptimize, afStepValue, asParamList, anParamList, anListIndex, mtParms)

      ' Load the Simple MA lines to the plot lines arrays
      LoadLines(moInd, moTrendlines, nNumLines, asLineName, aoLineColor, aenLineStyle, mtLines)

      ' Must also load the System Parameters
      asParamName(nNumParms - 1) = "Type"
      ' These writes come after LoadParameters, so they are the values passed on to
      ' InitializeParameters for the Type slot.
      aoParamType(nNumParms - 1) = enuParamType.enuParamTypeEnum
      abUseLimits(nNumParms - 1) = False
      ' Each enuMAType value converts to its ordinal (0 to 4), which selects the array slot
      ' written, for example enuExponential writes slot 0 and enuZeroLagExponential writes slot 4.
      afIncrement(CLng(enuMAType.enuExponential)) = 6
      afIncrement(CLng(enuMAType.enuSimple)) = 1
      afIncrement(CLng(enuMAType.enuTriangular)) = 2
      afIncrement(CLng(enuMAType.enuWeighted)) = 0
      afIncrement(CLng(enuMAType.enuZeroLagExponential)) = -1
      afIncrement(nNumParms - 1) = 0
      afHiLimit(CLng(enuMAType.enuExponential)) = 38
      afHiLimit(CLng(enuMAType.enuSimple)) = 7
      afHiLimit(CLng(enuMAType.enuTriangular)) = 4
      afHiLimit(CLng(enuMAType.enuWeighted)) = 1
      afHiLimit(CLng(enuMAType.enuZeroLagExponential)) = 0
      ' The five entries in the type list occupy indices 0 to 4, so 4 is the highest selectable
      ' position.
      afHiLimit(nNumParms - 1) = 4 ' MA is the last parameter
      afDefault(CLng(enuMAType.enuExponential)) = 20
      afDefault(CLng(enuMAType.enuSimple)) = 7
      afDefault(CLng(enuMAType.enuTriangular)) = 2
      afDefault(CLng(enuMAType.enuWeighted)) = 0
      afDefault(CLng(enuMAType.enuZeroLagExponential)) = 0
      afDefault(nNumParms - 1) = 1 ' Sandard Default Magic Numbers...
      abOptimize(CLng(enuMAType.enuExponential)) = True
      abOptimize(CLng(enuMAType.enuSimple)) = False
      abOptimize(CLng(enuMAType.enuTriangular)) = False
      abOptimize(CLng(enuMAType.enuWeighted)) = False
      abOptimize(CLng(enuMAType.enuZeroLagExponential)) = False
      abOptimize(nNumParms - 1) = False
      afStepValue(CLng(enuMAType.enuExponential)) = 4
      afStepValue(CLng(enuMAType.enuSimple)) = 1
      afStepValue(CLng(enuMAType.enuTriangular)) = 1
      afStepValue(CLng(enuMAType.enuWeighted)) = 0.05!
      afStepValue(CLng(enuMAType.enuZeroLagExponential)) = 0.05!
      afStepValue(nNumParms - 1) = 1

      ' Identification
      sName = "MA-" & moTrendlines.Name
      ' The ID is a fixed string, while the name and description take their suffix from the
      ' trendline object.
      sID = "MA-TLB"
      sDescription = "Moving Average - " & moTrendlines.Description

      ' Initialize the base class
      InitializeDescription(sName, sID, sDescription)
      InitializeParameters(nNumParms, asParamName, aoParamType, afDefault)
      InitializeDisplaySettings(nNumLines, asLineName, aoLineColor, aenLineStyle)
      InitializeParameterDisplaySettings(afIncrement, afHiLimit, abUseLimits, anListIndex, anParamList, asParamList)
      InitializeOptimization(afIncrement, afHiLimit, afStepValue, abOptimize)

   End Sub
   ''' <summary>
   ''' Only the records from nStartRec to nEndRec get signals, but the average is always computed
   ''' from record 0 so that values near nStartRec have history behind them.
   ''' </summary>
   Public Overrides Sub CreateSignals(ByVal nStartRec As Int32, ByVal nEndRec As Int32, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
      ' Translate to local variables
      WriteParametersBack(Me, moInd, moTrendlines)

      ' The length is read from the simple-average object after WriteParametersBack has refreshed
      ' it, and the same length is then passed to whichever average is selected.
      Dim nLength As Int32 = CType(moInd.ParameterValue(CType(CSimpleMovAvg.enuParameters.eLength, Int32)), Int32)
      Dim fSlopeLength As Single
      Dim fSlopeMin As Single
      Dim nMAType As enuMAType = CType(ParameterValue(mnNumParameters - 1), enuMAType)
      Dim fMAVal() As Single
      Dim oInd As CIndicatorBase

      ' Slope length comes from the short-above system slot and the minimum slope from the
      ' long-below slot. Each index is an offset past the indicator and trendline parameters.
      fSlopeLength = ParameterValue(moInd.NumParameters + moTrendlines.NumUserParms + modTLBSystemUtils.enuPARMS.enuParmShortAbove)
      fSlopeMin = ParameterValue(moInd.NumParameters + moTrendlines.NumUserParms + modTLBSystemUtils.enuPARMS.enuParmLongBelow)

      ' Create the Indicator with selected options
      Select Case nMAType
         Case enuMAType.enuExponential
            oInd = moIndExp
            ' If the indicator library reports failure, the method returns without recording any
            ' signals.
            If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, nLength, fMAVal) Then Exit Sub
         Case enuMAType.enuSimple
            oInd = moInd
            If Not oIndicators.indSimpleMovAvg(0, oDP.NumRec, oDP.ArrClose, nLength, fMAVal) Then Exit Sub
         Case enuMAType.enuTriangular
            oInd = moIndTriangular
            If Not oIndicators.indTriangularMovingAverage(0, oDP.NumRec, oDP.ArrClose, nLength, fMAVal) Then Exit Sub
         Case enuMAType.enuWeighted
            oInd = moIndWeighted
            If Not oIndicators.indWeightedMovAvg(0, oDP.NumRec, oDP.ArrClose, nLength, fMAVal) Then Exit Sub
         Case enuMAType.enuZeroLagExponential
            oInd = moIndZeroLag
            If Not oIndicators.indZeroLagExponentialMovingAverage(0, oDP.NumRec, oDP.ArrClose, nLength, fMAVal) Then Exit Sub
         ' A Type value outside the five known cases also leaves without signals.
         Case Else
            Exit Sub
      End Select

      ' Translate to local variables
      WriteParametersBack(Me, oInd, moTrendlines)

      ' Filter by slope
      ' Don't use the indicator from the set. Use the
      ' local variable since we know what it's specific
      ' parameters are
      Dim tSignals As CPatternBase.TypePatternResult()

      ' Passing Nothing and False here means no plot object is used while signals are detected.
      tSignals = RunSignals(nStartRec, _
                            nEndRec, _
                            oDP, _
                            oSignals, _
                            oIndicators, _
                            Nothing, _
                            False, _
                            moTrendlines, _
                            oInd, _
                            fMAVal)

      ' The slope length is passed in two argument positions of FilterSignalsBySlope.
      tSignals = FilterSignalsBySlope(nStartRec, _
                                      nEndRec, _
                                      fSlopeLength, _
                                      fSlopeMin, _
                                      fSlopeLength, _
                                      oIndicators, _
                                      oDP, _
                                      fMAVal, _
                                      tSignals)

      ' Write the signals back to the signals object
      RecordSignals(tSignals, oDP, oSignals, fMAVal)
   End Sub

   ''' <summary>
   ''' Unlike CreateSignals, this always processes the full record range 0 to NumRec - 1 and refuses
   ''' to run when the length is unusable.
   ''' </summary>
   Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
      ' Translate to local variables
      Dim fMAVal() As Single
      Dim oInd As CIndicatorBase

      Dim bDrawThickSignal As Boolean
      Dim bAutoColorBar As Boolean

      bDrawThickSignal = True
      bAutoColorBar = False

      ' Translate to local variables
      WriteParametersBack(Me, moInd, moTrendlines)
      ' Line settings are copied back as well as parameters, because this method draws the
      ' indicator.
      WriteLinesBack(Me, moInd, moTrendlines)

      ' Translate to local variables
      Dim nLength As Int32 = CType(moInd.ParameterValue(CType(CSimpleMovAvg.enuParameters.eLength, Int32)), Int32)
      Dim fSlopeLength As Single
      Dim fSlopeMin As Single
      ' The type comes from the last parameter, the same as in CreateSignals.
      Dim nMAType As enuMAType = CType(ParameterValue(mnNumParameters - 1), enuMAType)

      fSlopeLength = ParameterValue(moInd.NumParameters + moTrendlines.NumUserParms + modTLBSystemUtils.enuPARMS.enuParmShortAbove)
      fSlopeMin = ParameterValue(moInd.NumParameters + moTrendlines.NumUserParms + modTLBSystemUtils.enuPARMS.enuParmLongBelow)

      ' Error handling...
      If moInd.ParameterValue(CType(CSimpleMovAvg.enuParameters.eLength, Int32)) <= 0 Or _
         moInd.ParameterValue(CType(CSimpleMovAvg.enuParameters.eLength, Int32)) > oDP.NumRec Then Exit Sub
      ' With the length test just above, this means that if there are 50 records and the length is
      ' 60, nothing is computed or drawn.
      If oDP.NumRec <= 0 Then Exit Sub

      ' Create the Indicator with selected options
      Select Case nMAType
         Case enuMAType.enuExponential
            oInd = moIndExp
            If Not oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, nLength, fMAVal) Then Exit Sub
         Case enuMAType.enuSimple
            oInd = moInd
            If Not oIndicators.indSimpleMovAvg(0, oDP.NumRec, oDP.ArrClose, nLength, fMAVal) Then Exit Sub
         Case enuMAType.enuTriangular
            oInd = moIndTriangular
            If Not oIndicators.indTriangularMovingAverage(0, oDP.NumRec, oDP.ArrClose, nLength, fMAVal) Then Exit Sub
         Case enuMAType.enuWeighted
            oInd = moIndWeighted
            If Not oIndicators.indWeightedMovAvg(0, oDP.NumRec, oDP.ArrClose, nLength, fMAVal) Then Exit Sub
         Case enuMAType.enuZeroLagExponential
            oInd = moIndZeroLag
            If Not oIndicators.indZeroLagExponentialMovingAverage(0, oDP.NumRec, oDP.ArrClose, nLength, fMAVal) Then Exit Sub
         Case Else
            Exit Sub
      End Select

      ' Translate to local variables
      WriteParametersBack(Me, oInd, moTrendlines)
      WriteLinesBack(Me, oInd, moTrendlines)

      ' Filter by slope
      ' Don't use the indicator from the set. Use the
      ' local variable since we know what it's specific
      ' parameters are
      Dim tSignals As CPatternBase.TypePatternResult()

      ' Here the plot object and True are passed, unlike the signal-only call in CreateSignals.
      tSignals = RunSignals(0, _
                            oDP.NumRec - 1, _
                            oDP, _
                            oSignals, _
                            oIndicators, _
                            oPlot, _
                            True, _
                            moTrendlines, _
                            oInd, _
                            fMAVal)

      tSignals = FilterSignalsBySlope(0, _
                                      oDP.NumRec - 1, _
                                      fSlopeLength, _
                                      fSlopeMin, _
                                      fSlopeLength, _
                                      oIndicators, _
                                      oDP, _
                                      fMAVal, _
                                      tSignals)

      ' Write the signals back to the signals object
      RecordSignals(tSignals, oDP, oSignals, fMAVal)

      ' The selected average object draws its own line, using the settings copied in by
      ' WriteLinesBack.
      oInd.Plot(oDP, oIndicators, oPlot, Nothing)

      ' Plot the signals
      PlotSignals(tSignals, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, oInd, fMAVal, Nothing, Nothing, True)

   End Sub
   ''' <summary>
   ''' The declaration order fixes the values 0 to 4, which the constructor uses both as
   ''' parameter-array slots and as the Type list values, so reordering changes both.
   ''' </summary>
   Public Enum enuMAType
      enuExponential
      enuSimple
      enuTriangular
      enuWeighted
      enuZeroLagExponential
   End Enum
End Class
