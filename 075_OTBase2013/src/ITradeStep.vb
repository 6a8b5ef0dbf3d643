' Declares one step of a trade plan: a list of ITradeCondition objects plus started and completed
' flags, dates and an underlyer close. It has a binary round-trip, cloning and comparison.
' Validation is given the step's position among all steps and details of the symbol.
Imports System.Runtime.InteropServices

''' <exclude />
<Guid("3511C861-B2D1-4546-B53D-C342ADE2769E")> _
Public Interface ITradeStep
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As IO.BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeStep
    Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer
    Sub Clean()
    Function HasFilledOrder() As Boolean
    Function HasSubmittedOrder() As Boolean
    ''' <summary>
    ''' The Boolean result comes with the found condition and order indexes, which are returned
    ''' through ByRef arguments.
    ''' </summary>
    Function HasOneOrderCondition(ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As Boolean
    Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bStarted As Boolean, ByVal bCustom As Boolean, ByVal bPaperBased As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean

    ReadOnly Property Conditions() As List(Of ITradeCondition)
    Property Started() As Boolean
    Property Completed() As Boolean
    Property StartDate() As Date
    Property CompletedDate() As Date
    Property UnderlyerClose() As Single
End Interface
