' Contract for a trade step. A step holds a list of trade conditions, started and completed flags
' with their dates, and an underlyer close value. It can be written to and rebuilt from a binary
' stream, cloned, compared, cleaned and validated.
Imports System.Runtime.InteropServices

<Guid("B6E1C449-79F8-422A-B218-F309F9907503")> _
Public Interface ITradeStep
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    ''' <summary>
    ''' FromBinary and Clone take the same stops list and utility object, so both rebuilding paths
    ''' get the same outside references. FromBinary has to read fields in exactly the order ToBinary
    ''' writes them.
    ''' </summary>
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeStep
    Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer
    Sub Clean()
    Function HasFilledOrder() As Boolean
    Function HasSubmittedOrder() As Boolean
    ''' <summary>
    ''' Both indexes are ByRef, so the Boolean result can come back together with the condition and
    ''' order positions.
    ''' </summary>
    Function HasOneOrderCondition(ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As Boolean
    ''' <summary>
    ''' Returns pass or fail as a Boolean and passes any message back through the ByRef sError.
    ''' </summary>
    Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bStarted As Boolean, ByVal bCustom As Boolean, ByVal bPaperBased As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean
    ReadOnly Property Conditions() As List(Of ITradeCondition)
    Property Started() As Boolean
    Property Completed() As Boolean
    Property StartDate() As Date
    Property CompletedDate() As Date
    Property UnderlyerClose() As Single
End Interface
