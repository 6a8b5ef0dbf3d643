Imports System.Drawing
Imports EldeLin
Imports OSIndi

''' <summary>
''' Volume-accumulation trendline-break system. Parameters run in this order: indicator parameters,
''' trendline user parameters, then the system parameters. Unlike the MA system, there is no extra
''' Type slot.
''' </summary>
Public Class CSystemVACCTLB
   Inherits CSystemBase
#Region " Localized Variables "

   ' Number of Indicator Specific Parameters, Lines and Plots
   Private mnSystemParms As Int32
   Private mnSystemLines As Int32

   ' Number of Support System Parameters, Lines and Plots
   Private mnNumSystemParms As Int32
   Private mnNumSystemLines As Int32

#End Region

#Region " Optimization Settings "

   ' Default and increments
   Private Const mfLOWEST_VALUE As Single = -2
   Private Const mfCENTER_VALUE As Single = 0
   Private Const mfHIGHEST_VALUE As Single = 2
   Private Const mfINCREMENT_VALUE As Single = 1

   ' Threshold
   Private Const mfSHORT_ABOVE As Single = 0
   Private Const mfLONG_BELOW As Single = 0

#End Region

#Region " Local Variables "

   Private moInd As New CVolAccumulation
   Private moTrendlines As New CPatternTrendlines

#End Region
 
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
      nNumParms = moInd.NumParameters + moTrendlines.NumUserParms + mnNumSystemParms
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

      ' Assign the translated system parameters (input from TLB) to the CORE variables
      mnSystemParms = nNumParms - mnNumSystemParms
      ' mnSystemParms above is the index of the first system parameter. The slope length is read
      ' at + 0 and the slope minimum at + 1.
      mnSystemLines = nNumLines - mnNumSystemLines

      ' Load the indicator parameters to the parameters/lines arrays
      LoadParameters(moInd, moTrendlines, nNumParms, asParamName, aoParamType, afDefault, afIncrement, afHiLimit, abUseLimits, abOptimize, afStepValue, asParamList, anParamList, anListIndex, mtParms)

      ' Load the indicator lines to the plot lines arrays
      LoadLines(moInd, moTrendlines, nNumLines, asLineName, aoLineColor, aenLineStyle, mtLines)

      ' Must also load the System Parameters
      afIncrement(0) = 1
      ' Slots 0 to 2 are set by position, whatever LoadParameters put there, and these lines run
      ' after it so these values win. nNumParms must be at least 3.
      afIncrement(1) = 1
      afIncrement(2) = 1

      afHiLimit(0) = 100
      afHiLimit(1) = 100
      afHiLimit(2) = 100

      afStepValue(0) = 4
      afStepValue(1) = 4
      afStepValue(2) = 4

      ' Identification
      sName = moInd.Name & "-" & moTrendlines.Name
      sID = "VACC-TLB"
      ' IIf evaluates both arms before choosing. An empty Description falls back to the indicator
      ' Name.
      sDescription = CStr(IIf(moInd.Description = "", moInd.Name, moInd.Description)) & " - " & moTrendlines.Description

      ' Initialize the base class
      InitializeDescription(sName, sID, sDescription)
      InitializeParameters(nNumParms, asParamName, aoParamType, afDefault)
      InitializeDisplaySettings(nNumLines, asLineName, aoLineColor, aenLineStyle)
      InitializeParameterDisplaySettings(afIncrement, afHiLimit, abUseLimits, anListIndex, anParamList, asParamList)
      InitializeOptimization(afIncrement, afHiLimit, afStepValue, abOptimize)

   End Sub
   ''' <summary>
   ''' Volume accumulation is computed over all records, but signals are found and filtered only
   ''' within nStartRec to nEndRec. If the indicator call fails, nothing is recorded.
   ''' </summary>
   Public Overrides Sub CreateSignals(ByVal nStartRec As Int32, ByVal nEndRec As Int32, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

      ' Dim parms
      Dim fVOLACC() As Single
      Dim tSignals As CPatternBase.TypePatternResult()
      Dim bDrawThickSignal As Boolean = False
      Dim bAutoColorBar As Boolean = True

      Dim oPlot As CSystemPlotBase = Nothing

      ' Calculate the System

      ' Translate to local variables
      WriteParametersBack(Me, moInd, moTrendlines)
      ' Assigning the Single to Int32 rounds to the nearest even number, so a length of 2.5
      ' becomes 2 and 3.5 becomes 4.
      Dim nLength As Int32 = CSng(moInd.ParameterValue(CType(CVolAccumulation.enuParameters.eLength, Int32)))
      Dim fSlopeLength As Single = ParameterValue(mnSystemParms + 0)
      Dim fSlopeMin As Single = ParameterValue(mnSystemParms + 1)

      If oIndicators.indVolAccumulation(0, oDP.NumRec, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, nLength, 0, fVOLACC) Then

         tSignals = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, oPlot, False, moTrendlines, moInd, fVOLACC)

         ' Filter by Slope
         tSignals = FilterSignals(nStartRec, nEndRec, fSlopeLength, fSlopeMin, 0, True, oDP, fVOLACC, tSignals)

         ' Write the signals back to the signals object
         RecordSignals(tSignals, oDP, oSignals, fVOLACC)

      End If

   End Sub

   ''' <summary>
   ''' Nothing is drawn when the length is outside 1 to NumRec or when there are no records.
   ''' Otherwise signals are found, filtered, recorded and drawn over the whole series.
   ''' </summary>
   Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
      ' Declare a temp array to hold the values

      Dim fVOLACC() As Single
      Dim fHighDataCache As Single
      Dim fLowDataCache As Single
      Dim fOpenDataCache As Single
      Dim fCloseDataCache As Single
      Dim tSignals As CPatternBase.TypePatternResult()
      Dim fHighLastCache As Single
      Dim fLowLastCache As Single
      Dim fOpenLastCache As Single
      Dim fCloseLastCache As Single
      Dim nCacheRec As Int32
      Dim fPrices() As Single
      Dim fPivots() As Single
      Dim bDrawThickSignal As Boolean = True
      Dim bAutoColorBar As Boolean = False

      ' Update the parameters and lines with the interface parameter values. (These are the user selected options)
      WriteParametersBack(Me, moInd, moTrendlines)

      WriteLinesBack(Me, moInd, moTrendlines)

      ' Translate to local parm variables
      Dim nLength As Int32 = CSng(moInd.ParameterValue(CType(CVolAccumulation.enuParameters.eLength, Int32)))
      Dim fSlopeLength As Single = ParameterValue(mnSystemParms + 0)
      Dim fSlopeMin As Single = ParameterValue(mnSystemParms + 1)
      Dim nStartRec As Int32 = 0
      Dim nEndRec As Int32 = oDP.NumRec - 1

      Dim bShowAllSignals As Boolean = True
      If moInd.ParameterValue(CType(CVolAccumulation.enuParameters.eLength, Int32)) <= 0 Or moInd.ParameterValue(CType(CVolAccumulation.enuParameters.eLength, Int32)) > oDP.NumRec Then Exit Sub
      If oDP.NumRec <= 0 Then Exit Sub

      ' Allow for plotting on history
      ' (in the future this will be programmable within TLB)
      Dim bUseHistory As Boolean = True
      If Not bUseHistory Then
         oDP.ArrHigh(nCacheRec) = fHighLastCache
         oDP.ArrLow(nCacheRec) = fLowLastCache
         oDP.ArrOpen(nCacheRec) = fOpenLastCache
         oDP.ArrClose(nCacheRec) = fCloseLastCache
         If Not bUseHistory Then
            oDP.ArrHigh(nCacheRec) = fHighDataCache
            oDP.ArrLow(nCacheRec) = fLowDataCache
            oDP.ArrOpen(nCacheRec) = fOpenDataCache
            oDP.ArrClose(nCacheRec) = fCloseDataCache
         End If
      End If

      If oIndicators.indVolAccumulation(0, oDP.NumRec, oDP.ArrOpen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, oDP.ArrVolume, nLength, 0, fVOLACC) Then

         ' Set System Parameters
         fPrices = fVOLACC
         ' fPrices, fPivots and fVOLACC refer to one array, not copies. A write through any of
         ' them changes all three.
         fPivots = fVOLACC

         ' Identify the Signals
         tSignals = RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, oPlot, bShowAllSignals, moTrendlines, moInd, fVOLACC)

         ' Filter by Slope
         tSignals = FilterSignals(nStartRec, nEndRec, fSlopeLength, fSlopeMin, 0, bDrawThickSignal, oDP, fVOLACC, tSignals)

         ' Write the signals back to the signals object
         RecordSignals(tSignals, oDP, oSignals, fVOLACC)

         ' Plot the indicator(s)
         moInd.Plot(oDP, oIndicators, oPlot, Nothing)

         ' Plot the signals
         PlotSignals(tSignals, oDP, oSignals, oIndicators, oPlot, True, moTrendlines, moInd, fVOLACC, fPrices, fPivots, False)

         ' Draw Pivot Termination Lines
         If bAutoColorBar Then PlotPivots(fVOLACC, CType(moTrendlines.ParameterValue(0), CTrendline.enuPivotTerms), mnSystemLines, mnSystemLines, oPlot, oDP, manLineColor, manLineStyle, manLineWidth, fPrices, fPivots, oIndicators)

      End If
   End Sub

End Class
