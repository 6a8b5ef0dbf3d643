''' <summary>
''' Declares the COM-visible contract for a trade plan: an ordered list of trade steps, each holding
''' conditions and orders, tied to one account, symbol, periodicity and compression. A plan is
''' written to a BinaryWriter and read back from a BinaryReader, with the caller passing the symbol
''' context and stop list alongside the reader. Orders are grouped into legs with integer IDs, and
''' several queries locate an order by its step, condition and order index triple. Validation
''' reports failure by returning False and filling a ByRef enuValidationError and message, while
''' GetStateInfo packs the runtime picture into a TypeTradePlanState built from the nested record
''' structures.
''' </summary>
<System.Runtime.InteropServices.Guid("B968E72D-47B1-496D-8A94-48BAE908CC37")> Public Interface ITradePlan

    #Region "Enums"

    ''' <summary>
    ''' The numbering makes enuBoth (3) equal to enuLongs Or enuShorts (1 Or 2), so a value can be
    ''' tested against either side with a bitwise And.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("A4D525A0-0A9D-4A42-ADE4-6102FE196691")> Enum enuEntryType
        enuLongs = 1
        enuShorts = 2
        enuBoth = 3
    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so enuNoError is 1 and a zero-initialised variable of this type
    ''' matches none of the members until a validation method assigns it.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("AF54C9D8-CBD3-4AE1-AE31-8BF006061311")> Enum enuValidationError
        enuNoError = 1
        enuConditionError = 2
        enuOrderError = 3
        enuNextStepError = 4
        enuNoStepsError = 5
        enuTradePlanError = 6
    End Enum

    #End Region

    #Region "Structures"

    ''' <summary>
    ''' Snapshot of a plan's runtime state as returned by GetStateInfo; each nNum count field pairs
    ''' with the array below it and is kept equal to that array's length by the Add methods.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("E50602B8-3033-4053-87D5-42D71296539E")> Structure TypeTradePlanState
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
        ''' <summary>
        ''' VariantBool makes each Boolean cross to COM as a two-byte VARIANT_BOOL (-1 for True, 0
        ''' for False) rather than a four-byte Win32 BOOL.
        ''' </summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bLong As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bInPosition As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bOptionsOnly As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bFulcrum As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bPosition As Boolean
        Dim fUnderlyerLevel As Single
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bCompleted As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bActive As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bEditMode As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bProfitCurve As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bLossCurve As Boolean
        Dim fProfitCurve As Single
        Dim fLossCurve As Single
        Dim fCurveCommissions As Single
        Dim nCurrentStep As Integer
        Dim nNumSteps As Integer
        Dim nNumVirtuals As Integer
        Dim nNumOrders As Integer
        Dim nNumFulcrums As Integer
        ''' <summary>
        ''' In a freshly declared structure every array is Nothing and every count is 0; the first
        ''' ReDim Preserve creates the array, so no separate initialisation is needed.
        ''' </summary>
        Dim anStepRecs() As Integer
        Dim aoPositions() As CPositionInfo
        Dim atVirtuals() As TypeTradePlanStateVirtual
        Dim atOrders() As TypeTradePlanStateOrder
        Dim atFulcrums() As TypeTradePlanStateFulcrum

        ''' <summary>
        ''' Grows anStepRecs by one slot, stores nRec in it and advances the count; from nNumSteps =
        ''' 2 the array gets upper bound 2 (length 3), index 2 is set and the count becomes 3. Each
        ''' call copies the whole array, so n appends cost on the order of n squared element copies.
        ''' Because this is a structure method, calling it on a copy (such as a value returned from
        ''' a function or property) changes only that copy.
        ''' </summary>
        Public Sub AddStepRecord(ByVal nRec As Integer)

            ReDim Preserve anStepRecs(nNumSteps)
            anStepRecs(nNumSteps) = nRec
            nNumSteps = nNumSteps + 1

        End Sub

        ''' <summary>
        ''' Same grow-by-one append as AddStepRecord, keeping nNumVirtuals equal to the length of
        ''' atVirtuals.
        ''' </summary>
        Public Sub AddVirtual(ByVal tVirtual As TypeTradePlanStateVirtual)

            ReDim Preserve atVirtuals(nNumVirtuals)
            atVirtuals(nNumVirtuals) = tVirtual
            nNumVirtuals = nNumVirtuals + 1

        End Sub

        ''' <summary>
        ''' Same grow-by-one append as AddStepRecord, keeping nNumOrders equal to the length of
        ''' atOrders.
        ''' </summary>
        Public Sub AddOrder(ByVal tOrder As TypeTradePlanStateOrder)

            ReDim Preserve atOrders(nNumOrders)
            atOrders(nNumOrders) = tOrder
            nNumOrders = nNumOrders + 1

        End Sub

        ''' <summary>
        ''' Same grow-by-one append as AddStepRecord, keeping nNumFulcrums equal to the length of
        ''' atFulcrums.
        ''' </summary>
        Public Sub AddFulcrum(ByVal tFulcrum As TypeTradePlanStateFulcrum)

            ReDim Preserve atFulcrums(nNumFulcrums)
            atFulcrums(nNumFulcrums) = tFulcrum
            nNumFulcrums = nNumFulcrums + 1

        End Sub

    End Structure

    ''' <summary>
    ''' Per-condition record located by nStepIndex and nConditionIndex, carrying the present and
    ''' following level and threshold as pairs.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("0C85331E-8B27-4ff7-B45E-74622A7684A0")> Structure TypeTradePlanStateVirtual
        Dim nStepIndex As Integer
        Dim nConditionIndex As Integer
        ''' <summary>
        ''' BStr marshalling passes the string to COM clients as a length-prefixed BSTR.
        ''' </summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> Dim sAbbreviation As String
        Dim fCurrentLevel As Single
        Dim fNextLevel As Single
        Dim fCurrentThreshold As Single
        Dim fNextThreshold As Single
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bActive As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bLossType As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bPriceBased As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bHideFlag As Boolean
    End Structure

    ''' <summary>
    ''' Per-fulcrum record keyed by nID; it stores its own periodicity and compression, so these can
    ''' differ from the plan-level values.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("10A75A8D-CD82-48bd-B23A-332DE811C8A3")> Structure TypeTradePlanStateFulcrum
        Dim nID As Integer
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bEditing As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bArmed As Boolean
        Dim nArmedCondition As IFulcrum.enuFulcrumTradeCondition
        Dim nTradeCondition As IFulcrum.enuFulcrumTradeCondition
        Dim fLevel As Single
        Dim fUpperTradingLevel As Single
        Dim fLowerTradingLevel As Single
        Dim nPeriodicity As enuPeriodicity
        Dim nCompression As Short
    End Structure

    ''' <summary>
    ''' Per-order record located by the step, condition and order index triple, the same triple that
    ''' FirstOrder reports through its ByRef arguments.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("2BD78170-0DAC-40d2-BE83-F46C38D684CB")> Structure TypeTradePlanStateOrder
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> Dim sAbbreviation As String
        Dim nOrderType As IOrder.enuOrderType
        Dim nStepIndex As Integer
        Dim nConditionIndex As Integer
        Dim nOrderIndex As Integer
        Dim fStopLevel As Single
        Dim fLimitLevel As Single
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bSubmitted As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bPriceBased As Boolean
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bEntry As Boolean
    End Structure

    #End Region

    #Region "Methods"

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    ''' <summary>
    ''' Besides the reader, the caller supplies account, symbol, country, exchange, symbol type,
    ''' periodicity, compression, stop list and utility object, so all of that context must be known
    ''' before a plan can be read.
    ''' </summary>
    Sub FromBinary(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility, ByVal oReader As System.IO.BinaryReader)
    Sub AddTradeStep(ByVal oTradeStep As ITradeStep)
    Sub InsertTradeStep(ByVal nIndex As Integer, ByVal oNewStep As ITradeStep)
    Sub RemoveTradeStep(ByVal nIndex As Integer)
    ''' <summary>
    ''' The three Boolean arguments act as filters on which orders in the leg are returned.
    ''' </summary>
    Function LegOrders(ByVal nLegID As Integer, ByVal bAll As Boolean, ByVal bSubmitted As Boolean, ByVal bExecuted As Boolean) As List(Of ITradePlanOrder)
    ''' <summary>
    ''' Returns the order and also reports its position by writing the step, condition and order
    ''' indexes back through the ByRef arguments.
    ''' </summary>
    Function FirstOrder(ByVal nLegID As Integer, ByRef nStepIndex As Integer, ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As ITradePlanOrder
    Function FirstOrderInLeg(ByVal nStep As Integer, ByVal nCondition As Integer, ByVal nOrder As Integer) As Boolean
    Sub IdentifyLegs()
    Function GetLegID(ByVal oTPOrder As ITradePlanOrder) As Integer
    ''' <summary>
    ''' UpdateNextStep and GetReferenceCount both work on the next-step value that a condition
    ''' stores.
    ''' </summary>
    Sub UpdateNextStep(ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal nNextStep As Integer)
    Function GetReferenceCount(ByVal nNextStep As Integer) As Integer
    Function UnderlyerLegID() As Integer
    Function GetStepSummary(ByVal nStep As Integer) As String
    Function GetExpectedLegs(ByVal nStep As Integer, ByVal oDP As CNSDPBase, ByVal nRec As Integer) As Dictionary(Of Integer, IOrderClassInfo)
    Function GetExpectedLegQuantity(ByVal nLegID As Integer, ByVal nStep As Integer) As Single
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradePlan
    Function CompareTo(ByVal oTradePlan As ITradePlan, ByVal bInvertVBAFormulae As Boolean) As Integer
    ''' <summary>
    ''' Builds a TypeTradePlanState from data-provider records up to nEndRec and dEndDate, the
    ''' supplied positions and the current step and condition.
    ''' </summary>
    Function GetStateInfo(ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal aoPositions() As CPositionInfo, ByVal bEditMode As Boolean, ByVal fAdjusterValue As Single, ByVal nCurrentStep As Integer, ByVal nCurrentCondition As Integer, ByVal nEndRec As Integer, ByVal dEndDate As Date, ByVal dLastClose As Double) As TypeTradePlanState
    Function LastExecutedOrder(ByVal nLegID As Integer) As ITradePlanOrder
    Function GetRecentOrderLevel(ByVal nLegID As Integer, ByVal oDP As CNSDPBase, ByVal nEndRec As Integer) As Double
    Sub SetDirection(ByVal nEntryAction As IOrder.enuOrderAction)
    Function EnsureConditions(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As Boolean
    ''' <summary>
    ''' Returns False on failure and sets nError to the matching enuValidationError member with a
    ''' message in sError.
    ''' </summary>
    Function Validate(ByVal oOrderSupport As IOrderSupport, ByVal bOmniPilot As Boolean, ByVal bRequireBrokerStop As Boolean, ByRef nError As enuValidationError, ByRef sError As String) As Boolean
    Function ValidateCondition(ByVal nUnderlyerSymbolType As enuSymbolType, ByVal nStepIndex As Integer, ByVal nConditionIndex As Integer, ByVal oOrderSupport As IOrderSupport, ByRef nError As enuValidationError, ByRef sError As String) As Boolean
    Function ValidateForExecution(ByVal oOrderSupport As IOrderSupport, ByVal oDP As CNSDPBase, ByVal oIndicatorLib As CIndicatorLibBase, ByVal nMode As enuMode, ByVal bValidateQuantity As Boolean, ByRef nError As enuValidationError, ByRef sError As String) As Boolean
    Function ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility) As Boolean
    ''' <summary>
    ''' This overload adds a single condition to the data check made by the two-argument overload.
    ''' </summary>
    Function ValidateCurrentData(ByVal oDP As CNSDPBase, ByVal oOTUtility As IOTUtility, ByVal oCondition As ITradeCondition) As Boolean
    Function IsBeingAdjusted() As Boolean
    Sub InvertVBA()
    Sub SetOptionContractForLeg(ByVal oOption As IOption, ByVal nLegID As Integer)
    Sub CopyLegInfo(ByVal oTPOrderSource As ITradePlanOrder)

    #End Region

    #Region "Properties"

    Property TemplateTarget() As ITradePlanTemplate.enuTemplateTarget
    Property OptionsClass() As ITradePlanTemplate.enuOptionsClass
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Periodicity() As enuPeriodicity
    Property Compression() As Short
    Property LongSide() As Boolean
    Property CloseAllOnComplete() As Boolean
    Property Started() As Boolean
    Property StartDate() As Date
    Property Completed() As Boolean
    Property CompletedDate() As Date
    Property ProcessedDate() As Date
    Property InitialQuantity() As Single
    Property CurrentStep() As Integer
    Property PreviousStep() As Integer
    ReadOnly Property NumSteps() As Integer
    ReadOnly Property Steps() As List(Of ITradeStep)
    ''' <summary>
    ''' Being Default, this indexer can be reached as plan(i) as well as plan.StepByIndex(i).
    ''' </summary>
    Default ReadOnly Property StepByIndex(ByVal nIndex As Integer) As ITradeStep
    Property TradePlanBase() As String
    Property UpdateInDB() As Boolean
    Property ReProcess() As Boolean

    #End Region

End Interface
