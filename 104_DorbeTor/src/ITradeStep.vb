' Declares one step of a trade plan. A step can write itself to a binary stream and read itself
' back, clone itself, and compare itself with another step. It also tracks whether it has started
' and completed, with the dates of each, reports the state of its orders, exposes its conditions
' and validates itself against its place in the plan. FromBinary and Clone both take the same stop
' list and utility object, so a restored or copied step is rebuilt against context the caller
' supplies.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Collections.Generic
Imports System.Runtime.InteropServices


''' <summary>
''' The Guid attribute fixes the COM identity of this interface, so COM clients built against it
''' stop binding if it changes.
''' </summary>
<Guid("B0AA8621-B64C-4AB2-90E7-CEF48BA5E815")> Public Interface ITradeStep
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' An implementation's FromBinary has to consume exactly what its ToBinary wrote, in the same
    ''' order, or every later read from the shared reader goes out of step.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeStep
    ''' <summary>
    ''' The Boolean switch travels with the other step, so the same pair of steps can compare
    ''' differently depending on bInvertVBAFormulae.
    ''' </summary>
    Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer
    Sub Clean()
    Property Started() As Boolean
    Property Completed() As Boolean
    Property StartDate() As Date
    Property CompletedDate() As Date
    Function HasFilledOrder() As Boolean
    Function HasSubmittedOrder() As Boolean
    ''' <summary>
    ''' The Boolean result is paired with two ByRef indexes, so the callee can also pass back which
    ''' condition and which order it found.
    ''' </summary>
    Function HasOneOrderCondition(ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As Boolean
    ReadOnly Property Conditions() As List(Of ITradeCondition)
    ''' <summary>
    ''' Success comes back as the Boolean and the message through ByRef sError; the step index and
    ''' total count let a check depend on the step's position in the plan.
    ''' </summary>
    Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bStarted As Boolean, ByVal bCustom As Boolean, ByVal bPaperBased As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean
    Property UnderlyerClose() As Single
End Interface
