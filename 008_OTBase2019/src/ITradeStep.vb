' Declares the COM contract for one step of a trade plan: a list of ITradeCondition objects with
' started and completed flags and dates. ToBinary and FromBinary persist a step, and Clone copies
' it. Like the template, FromBinary and Clone take a stops SortedList and an IOTUtility.
Imports System.Runtime.InteropServices

<Guid("CBAC0F2E-C527-4A7A-AD6F-F2B0912677C3")>
Public Interface ITradeStep

#Region " Step support "
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeStep

    Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer
    Sub Clean()

    Function HasFilledOrder() As Boolean
    Function HasSubmittedOrder() As Boolean


    ''' <summary>
    ''' Returns a Boolean and passes a condition index and an order index back by reference.
    ''' </summary>
    Function HasOneOrderCondition(ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As Boolean
    ''' <summary>
    ''' The step receives its position as nCurrentStep out of nTotalSteps plus run flags and symbol
    ''' data, and any error text comes back through sError.
    ''' </summary>
    Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bStarted As Boolean, ByVal bCustom As Boolean,
                      ByVal bPaperBased As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean

    ReadOnly Property Conditions() As Generic.List(Of ITradeCondition)

    Property Started() As Boolean
    Property Completed() As Boolean
    Property StartDate() As Date
    Property CompletedDate() As Date

    ' step context for blind steps
    Property UnderlyerClose() As Single

#End Region

End Interface
