' Declares the trade plan contract: an ordered list of trade steps whose orders form legs, with
' binary persistence, validation, leg lookup and cloning. It also declares value structures that
' snapshot a plan's state for in-process clients. GetStateInfo returns a TypeTradePlanState, which
' collects step record numbers, virtuals, orders and fulcrums through its Add methods. Each Add
' method grows one array and its paired count together. The fulcrum, order and virtual structures
' are the element types of those arrays. Orders and virtuals record their place in the plan as
' step and condition indexes.
Imports System.Runtime.InteropServices
Imports System.Collections.Generic

<GuidAttribute("094A4AE4-4936-4186-B967-1E42F98C2190")> _
Public Interface ITradePlan

  ''''''''''''''''''''''''''''''''''' TradePlanBase Structures

  ' THIS DATA TYPE IS NOT COMPATIBLE WITH COM,
  ' AND THEREFORE CAN ONLY BE USED BY IN-PROCESS CLIENTS
  ' (SUCH AS CHARTING)
  <GuidAttribute("B9A21603-1644-4A74-A787-EB5EFCB866FC")> Structure TypeTradePlanState
      Dim tSymbolInfo As tSymbol
  Dim nPeriodicity As enuPeriodicity
  Dim nCompression As Short

  ''' <summary>
  ''' VariantBool marshals these flags as VARIANT_BOOL, where True is -1, whenever the structure
  ''' crosses an interop boundary.
  ''' </summary>
  <MarshalAs(UnmanagedType.VariantBool)> Dim bLong As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bInPosition As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bOptionsOnly As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bFulcrum As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bPosition As Boolean

  Dim fUnderlyerLevel As Single

  <MarshalAs(UnmanagedType.VariantBool)> Dim bCompleted As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bActive As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bPending As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bEditMode As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bProfitCurve As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bLossCurve As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bHasSpreadPlan As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bCurveLabelsPercent As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bCurveLabelsPoints As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bCurveLabelsTotalGain As Boolean
  Dim fProfitCurve As Single
  Dim fLossCurve As Single
  Dim fCurveCommissions As Single

  Dim fEntryLevel As Single

  <MarshalAs(UnmanagedType.BStr)> Dim sTPExchange As String
  <MarshalAs(UnmanagedType.BStr)> Dim sAccountName As String

  ''' <summary>
  ''' The Add methods keep each of the four counts below equal to the length of its array.
  ''' nCurrentStep is separate and is not changed by them.
  ''' </summary>
  Dim nCurrentStep As Integer
  Dim nNumSteps As Integer
  Dim nNumVirtuals As Integer
  Dim nNumOrders As Integer
  Dim nNumFulcrums As Integer

  ''' <summary>
  ''' In a default structure these arrays start as Nothing until the first Add call. colPositions is
  ''' a List reference, so copying the structure shares that list rather than duplicating it.
  ''' </summary>
  Dim anStepRecs() As Integer
  Dim colPositions As List(Of CPositionInfo)
  Dim atVirtuals() As TypeTradePlanStateVirtual
  Dim atOrders() As TypeTradePlanStateOrder
  Dim atFulcrums() As TypeTradePlanStateFulcrum

  ' these members used by option portfolio
  Dim dMultiplierDate As Date
  Dim nOptionLabelJustify As IOptionFinderSettings.enuOptionLabelJustify

  ''' <summary>
  ''' Grows the array by one slot and appends. Example: with nNumSteps = 0 and anStepRecs Nothing,
  ''' ReDim Preserve anStepRecs(0) makes a one-element array, nRec goes into index 0 and the count
  ''' becomes 1. The next call resizes to (1), giving two elements. Every call copies the whole
  ''' array, so n appends cost O(n²) element copies.
  ''' </summary>
  Public Sub AddStepRecord(ByVal nRec As Integer)
    ReDim Preserve anStepRecs(nNumSteps)
    anStepRecs(nNumSteps) = nRec
    nNumSteps = nNumSteps + 1
  End Sub

  ''' <summary>
  ''' Same append pattern on atVirtuals. Because the structure is a value type, calling this on a
  ''' copy, such as one received ByVal, updates only that copy.
  ''' </summary>
  Public Sub AddVirtual(ByVal tVirtual As TypeTradePlanStateVirtual)
    ReDim Preserve atVirtuals(nNumVirtuals)
    atVirtuals(nNumVirtuals) = tVirtual
    nNumVirtuals = nNumVirtuals + 1
  End Sub

  ''' <summary>
  ''' Same append pattern on atOrders. ReDim Preserve allocates a new array, so a copy of the
  ''' structure made earlier keeps the old array and count and does not see later appends.
  ''' </summary>
  Public Sub AddOrder(ByVal tOrder As TypeTradePlanStateOrder)
    ReDim Preserve atOrders(nNumOrders)
    atOrders(nNumOrders) = tOrder
    nNumOrders = nNumOrders + 1
  End Sub

  ''' <summary>
  ''' Same append pattern on atFulcrums. Nothing here checks nID, so appending the same fulcrum
  ''' twice stores it twice.
  ''' </summary>
  Public Sub AddFulcrum(ByVal tFulcrum As TypeTradePlanStateFulcrum)
    ReDim Preserve atFulcrums(nNumFulcrums)
    atFulcrums(nNumFulcrums) = tFulcrum
    nNumFulcrums = nNumFulcrums + 1
  End Sub
End Structure

' THIS DATA TYPE IS NOT COMPATIBLE WITH COM,
' AND THEREFORE CAN ONLY BE USED BY IN-PROCESS CLIENTS
' (SUCH AS CHARTING)
  <GuidAttribute("A0B38BD7-6654-4AE3-A4D7-18C0B42D1772")> _
Structure TypeTradePlanStateFulcrum
  ''' <summary>
  ''' Value record of one fulcrum. nArmedCondition and nTradeCondition share the
  ''' IFulcrum.enuFulcrumTradeCondition type, and dDateActivated keeps Date's default value until it
  ''' is assigned.
  ''' </summary>
  Dim nID As Integer

  <MarshalAs(UnmanagedType.VariantBool)> Dim bEditing As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bArmed As Boolean
  Dim nArmedCondition As IFulcrum.enuFulcrumTradeCondition
  Dim nTradeCondition As IFulcrum.enuFulcrumTradeCondition
  Dim fLevel As Single
  Dim fUpperTradingLevel As Single
  Dim fLowerTradingLevel As Single
  Dim nPeriodicity As enuPeriodicity
  Dim nCompression As Short
  Dim dDateActivated As Date
End Structure

<GuidAttribute("DA4C2531-2073-427D-BA55-0A1E2F46A7DD")> _
 Structure TypeTradePlanStateOrder
      ''' <summary>
      ''' nStepIndex, nConditionIndex and nOrderIndex locate the order within the plan. These are
      ''' the same three coordinates that FirstOrder returns ByRef.
      ''' </summary>
      <MarshalAs(UnmanagedType.BStr)> Dim sAbbreviation As String
      Dim nOrderType As IOrder.enuOrderType
  Dim nStepIndex As Integer
  Dim nConditionIndex As Integer
  Dim nOrderIndex As Integer
  Dim fStopLevel As Single
  Dim fLimitLevel As Single
  <MarshalAs(UnmanagedType.VariantBool)> Dim bSubmitted As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bFilled As Boolean
  <MarshalAs(UnmanagedType.VariantBool)> Dim bPriceBased As Boolean
      <MarshalAs(UnmanagedType.VariantBool)> Dim bEntry As Boolean
End Structure

  <GuidAttribute("1F08ACD8-9877-46BA-BD29-7857D709E428")> _
 Structure TypeTradePlanStateVirtual
      ''' <summary>
      ''' A virtual is located by step and condition index only, and holds paired current and next
      ''' values for both level and threshold.
      ''' </summary>
      Dim nStepIndex As Integer
      Dim nConditionIndex As Integer
      <MarshalAs(UnmanagedType.BStr)> Dim sAbbreviation As String
      Dim fCurrentLevel As Single
      Dim fNextLevel As Single
      Dim fCurrentThreshold As Single
      Dim fNextThreshold As Single
      <MarshalAs(UnmanagedType.VariantBool)> Dim bActive As Boolean
      <MarshalAs(UnmanagedType.VariantBool)> Dim bLossType As Boolean
      <MarshalAs(UnmanagedType.VariantBool)> Dim bPriceBased As Boolean
      <MarshalAs(UnmanagedType.VariantBool)> Dim bHideFlag As Boolean
      <MarshalAs(UnmanagedType.VariantBool)> Dim bHasOrderTie As Boolean
      <MarshalAs(UnmanagedType.VariantBool)> Dim bSaved As Boolean
End Structure

#Region "Enumerations"

  <GuidAttribute("42A42D9F-5B66-46F3-95A3-199CD2DEA1C3")> _
  Enum enuValidationError
      ''' <summary>
      ''' Numbering starts at 1, so an enuValidationError that was never assigned holds 0, which
      ''' matches no member, not even enuNoError. Set nError explicitly.
      ''' </summary>
      enuNoError = 1
      enuConditionError = 2
      enuOrderError = 3
      enuNextStepError = 4
      enuNoStepsError = 5
      enuTradePlanError = 6
  End Enum

  <GuidAttribute("02A60C93-DFF4-4EBE-985F-ACCF180159A1")> _
  Enum enuEntryType
      ''' <summary>
      ''' enuBoth equals enuLongs (1) Or enuShorts (2), that is 3.
      ''' </summary>
      enuLongs = 1
      enuShorts = 2
      enuBoth = 3
  End Enum

#End Region

#Region "Properties and Methods"

  Property TemplateTarget() As ITradePlanTemplate.enuTemplateTarget
  Property OptionsClass() As ITradePlanTemplate.enuOptionsClass
  Property AccountName() As String
  Property Symbol() As String
  Property Country() As String
  Property Exchange() As String
  Property SymbolType() As enuSymbolType
  Property Periodicity() As enuPeriodicity
  Property Compression() As Short
  Property TPExchange() As String
  Property LongSide() As Boolean
  ReadOnly Property CustomPlan() As Boolean
  Property CloseAllOnComplete() As Boolean
  Property Started() As Boolean
  Property StartDate() As Date
  Property Completed() As Boolean
  Property CompletedDate() As Date
  Property ProcessedDate() As Date
  Property InitialQuantity() As Single       'default 1000 shares
  Property CurrentStep() As Integer
  Property PreviousStep() As Integer
  ReadOnly Property Steps() As List(Of ITradeStep)
  ReadOnly Property LegCount() As Integer
  Property TradePlanBase() As String
  Property UpdateInDB() As Boolean                        'True if the database needs to be updated
  Property ReProcess() As Boolean                         'True if the trade plan needs to be reprocessed
  Property OptionFinderSettings() As IOptionFinderSettings               'Must be set by the client, similar to a colorcount value.
  Property OptionSearchSettings() As IOptionSearchSettings
  Property Source() As String

  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

  ''' <summary>
  ''' Account, symbol, periodicity, compression and exchange arrive as arguments alongside oReader,
  ''' so the caller must already know them when restoring a plan. colStops and oOTUtility are the
  ''' same pair that Clone and EnsureConditions take.
  ''' </summary>
  Sub FromBinary(ByVal sAccountName As String, _
                 ByVal sSymbol As String, _
                 ByVal sCountry As String, _
                 ByVal sExchange As String, _
                 ByVal nSymbolType As enuSymbolType, _
                 ByVal nPeriodicity As enuPeriodicity, _
                 ByVal nCompression As Short, _
                 ByVal sTPExchange As String, _
                 ByVal colStops As SortedList, _
                 ByVal oOTUtility As IOTUtility, _
                 ByVal oReader As System.IO.BinaryReader)

  Sub AddTradeStep(ByVal oTradeStep As ITradeStep)    'adds a step as the last step
  Sub InsertTradeStep(ByVal nIndex As Integer, ByVal oNewStep As ITradeStep)  'inserts step into the trade plan steps at index
  'Removes the trade step and reorders the trade plan.
  'Removing a trade step has implications upon further steps in the plan. For instance, a
  'virtual in a later condition could be referencing an indicator in the step being removed.
  'Additionally, next steps could reference a step deeper in the plan.
  Sub RemoveTradeStep(ByVal nIndex As Integer)

  Function LegOrders(ByVal nLegID As Integer, _
                     ByVal bAll As Boolean, _
                     ByVal bSubmitted As Boolean, _
                     ByVal bExecuted As Boolean) As List(Of ITradePlanOrder)

  ''' <summary>
  ''' The step, condition and order indexes of the order found come back through ByRef parameters,
  ''' matching the coordinates stored in TypeTradePlanStateOrder.
  ''' </summary>
  Function FirstOrder(ByVal nLegID As Integer, _
                      ByRef nStepIndex As Integer, _
                      ByRef nConditionIndex As Integer, _
                      ByRef nOrderIndex As Integer) As ITradePlanOrder

  Function FirstOrderInLeg(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer) As Boolean
  Sub IdentifyLegs()
  Function GetLegID(ByVal oTPOrder As ITradePlanOrder) As Integer
  'ensures that after inserting a step at the nStepIndex, any steps previously referecing that step or beyond
  'have their references adjusted accordingly
  Sub UpdateNextStep(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal nNextStep As Integer)
  Function GetReferenceCount(ByVal nNextStep As Integer) As Integer
  Function UnderlyerLegID() As Integer
  Function GetStepSummary(ByVal nStep As Integer) As String

  Function GetExpectedLegs(ByVal nStep As Integer, ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Dictionary(Of Integer, IOrderClassInfo)
  Function GetExpectedLegQuantity(ByVal nLegID As Integer, ByVal nStep As Integer) As Single
  Function GetOptionFromPriorLegOrder(ByVal nLegID As Integer) As IOption
  ''' <summary>
  ''' Takes the same colStops and oOTUtility dependencies as FromBinary and EnsureConditions.
  ''' </summary>
  Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlan
  'compares the trade plan with another; returns 0 if the same; otherwise, less than 0 or greater than zero (as with system comparing)
  Function CompareTo(ByVal oTradePlan As ITradePlan, ByVal bInvertVBAFormulae As Boolean) As Integer

  ''' <summary>
  ''' Builds the TypeTradePlanState snapshot. Its colPositions parameter has the same List(Of
  ''' CPositionInfo) type as the snapshot's colPositions field.
  ''' </summary>
  Function GetStateInfo(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal colPositions As List(Of CPositionInfo), ByVal bEditMode As Boolean, ByVal fAdjusterValue As Single, ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nEndRec As Integer, ByVal dEndDate As Date, ByVal dLastClose As Double) As TypeTradePlanState


  Function LastExecutedOrder(ByVal nLegID As Integer) As ITradePlanOrder
  'Determines the most recent order level (based on stop price) for the given leg
  'Will return 0 if not found
  'nLegID is the leg of orders to search for
  'Both the stop lvel and limit level are checked, although the stop level takes precedence
  Function GetRecentOrderLevel(ByVal nLegID As Integer, ByVal oDP As CNSDPBase, ByVal nEndRec As Integer) As Double

  Sub SetPlanDirection(ByVal nAction As IOrder.enuOrderAction)
  Sub SetLegDirection(ByVal nAction As IOrder.enuOrderAction, ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer)
  Function EnsureConditions(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As Boolean
  ''' <summary>
  ''' The result comes back in four places: the Boolean return plus ByRef nError, sError and
  ''' bOptionOrderWarning. ValidateCondition has the same outputs for a single step and condition.
  ''' </summary>
  Function Validate(ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderWarning As Boolean, ByRef nError As enuValidationError, ByRef sError As String) As Boolean
  Function ValidateCondition(ByVal nUnderlyerSymbolType As enuSymbolType, ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal oOrderSupport As IOrderSupport, ByRef bOptionOrderWarning As Boolean, ByRef nError As enuValidationError, ByRef sError As String) As Boolean
  Function ValidateForExecution(ByVal oOrderSupport As IOrderSupport, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal nMode As enuMode, ByVal bValidateQuantity As Boolean, ByRef nError As enuValidationError, ByRef sError As String) As Boolean
  Function ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility) As Boolean
  ''' <summary>
  ''' Same check as the overload above, with an extra ITradeCondition argument.
  ''' </summary>
  Function ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility, ByVal oCondition As ITradeCondition) As Boolean
  Function IsBeingAdjusted() As Boolean
  Sub InvertVBA()
  Sub SetOptionContractForLeg(ByVal oOption As IOption, ByVal nLegID As Integer)

  Sub CopyLegInfo(ByVal oTPOrderSource As ITradePlanOrder)
  Sub ApplySpreadRatio(ByVal fRatio As Single)
  Sub ExtendPlan(ByVal oOrderSupport As IOrderSupport, ByVal oDP As CNSDPBase, ByVal bPopulateOrder As Boolean, ByVal oOption As IOption)

  Sub Clean()

  Function DetermineInitialQuantity(ByVal fNewQuantity As Single) As Single
  Function HasOptionOrders() As Boolean
  Function HasOrdersToSubmit() As Boolean
  ''' <summary>
  ''' All four flags are ByRef outputs, so callers pass four Boolean variables to receive them.
  ''' </summary>
  Sub GetEntryExitOrderTypes(ByRef bMOOEntry As Boolean, ByRef bMOCEntry As Boolean, ByRef bMOOExit As Boolean, ByRef bMOCExit As Boolean)

#End Region

End Interface
