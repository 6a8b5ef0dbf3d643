' Declares the COM contract for a trade plan. The plan is built from an ITradePlanTemplate and an
' IOTUtility through SetTemplate, and holds Integer-keyed ITradeStep objects, descriptive and
' option or basket settings, and queries on the state of its orders. enuTriggeredStep reports
' which kind of step fired. enuValidationError is also the result type that ITradePlanTemplate
' validation returns through a ByRef argument.
Imports System.Runtime.InteropServices

<Guid("78CCE697-8F38-45d6-A137-B10D332A0AFA")> _
Public Interface ITradePlan

    ''' <summary>
    ''' Explicit values run from -1 for enuInvalid through 0 for a new entry up to 3 for a completed
    ''' trade, so -1 lies outside the range of real triggers.
    ''' </summary>
    Enum enuTriggeredStep
        enuInvalid = -1
        enuNewEntry = 0
        enuNextEntry = 1
        enuNextExit = 2
        enuTradeCompleted = 3
    End Enum

    ''' <summary>
    ''' These members have no explicit values, so enuValidated is 0, enuValidatedWithError is 1 and
    ''' enuInvalid is 2.
    ''' </summary>
    Enum enuValidationError
        enuValidated
        enuValidatedWithError
        enuInvalid
    End Enum

#Region " Initialization support "
    ReadOnly Property TradePlanType() As ITradePlanTemplate.enuTemplateTarget

    Function GetTemplate() As ITradePlanTemplate
    ''' <summary>
    ''' SetTemplate needs an IOTUtility alongside the template, while GetTemplate returns only the
    ''' template.
    ''' </summary>
    Sub SetTemplate(ByVal oTemplate As ITradePlanTemplate, ByVal oUtility As IOTUtility)

    ''' <summary>
    ''' Sets class, right, side, pricing, fill style, strategy, quantity, basket type and allocation
    ''' mode in one call, and reports the outcome as a Boolean.
    ''' </summary>
    Function AssignOptionProperty(ByVal sClass As String,
                          ByVal nRight As enuOptionCallPut, ByVal nSide As enuBuySell, ByVal nPricing As enuOptionPricingType,
                          ByVal nFillStyle As enuOptionFillStyle, ByVal nStrategy As enuOptionStrategy, ByVal fQuantity As Single,
                          ByVal nBasketType As enuBasketType, ByVal nAllocationMode As enuAllocationMode) As Boolean


#End Region


#Region " Properties - Common "
    Property Name() As String
    Property Template() As String
    Property Entity() As String
    Property StrategyBased() As Boolean
    Property Type() As String
    Property Imported() As Boolean
    Property Account() As String

    Property Stopped() As Boolean
    Property Status() As enuTradeStepStatus
    Property TimeInTrade() As Single
    Property DeclaredOBPE() As Single
    Property DeclaredOBPN() As Single
    ReadOnly Property CurrentStep() As Integer

    ReadOnly Property TriggeredStep() As enuTriggeredStep
    ReadOnly Property TriggeredSignal() As String

    ''' <summary>
    ''' Steps is keyed by an Integer, the same type that CurrentStep reports.
    ''' </summary>
    ReadOnly Property Steps() As Dictionary(Of Integer, ITradeStep)
#End Region

#Region " Options "
    Property OptionClass() As String
    Property OptionRight() As enuOptionCallPut
    Property OptionSide() As enuBuySell
    Property OptionFillStyle() As enuOptionFillStyle
    Property RiskProfile() As enuOptionStrategy
    Property PricingType() As enuOptionPricingType
    ReadOnly Property SpreadType() As enuOptionSpreadingType

    Property BasketType() As enuBasketType
    Property AllocationMode() As enuAllocationMode
#End Region

#Region " Advice Related "
    Property ExitDate() As Date
    Property TimeCreated() As Date
#End Region

    ReadOnly Property Reversing() As Boolean

#Region " Use of the object "
    Function HasSubmittedPositionalOrder() As Boolean
    Function HasEndSubmittedOrder() As Boolean
    Function HasSubmittedOrder() As Boolean
    Function HasPendingOrder() As Boolean
    Function HasFilledOrder() As Boolean

    Sub Clean()

#End Region
End Interface
