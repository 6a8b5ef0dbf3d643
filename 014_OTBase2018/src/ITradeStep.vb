' Sets the contract for one step of a trade plan, tagged with a fixed GUID. A step holds a list of
' trade conditions and its own started and completed state, with dates and an underlyer close. It
' can be written to and read from a binary stream, cloned, compared, cleaned and validated.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("C0FDCA41-4E62-44E2-BA5A-0FCFF4FB6D9D")> _
Public Interface ITradeStep

#Region " Methods"

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader, ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility)
    Function Clone(ByVal colStops As SortedList, ByVal oOTUtility As IOTUtility) As ITradeStep
    Function CompareTo(ByVal oTradeStep As ITradeStep, ByVal bInvertVBAFormulae As Boolean) As Integer
    Sub Clean()
    Function HasFilledOrder() As Boolean
    Function HasSubmittedOrder() As Boolean
    Function HasOneOrderCondition(ByRef nConditionIndex As Integer, ByRef nOrderIndex As Integer) As Boolean
    ''' <summary>
    ''' Failure reasons come back through the ByRef sError string, alongside the False result.
    ''' </summary>
    Function Validate(ByVal nCurrentStep As Integer, ByVal nTotalSteps As Integer, ByVal bStarted As Boolean, ByVal bCustom As Boolean, ByVal bPaperBased As Boolean, ByVal sSymbol As String, ByVal sExchange As String, ByRef sError As String) As Boolean

#End Region

#Region " Properties"

    ReadOnly Property Conditions() As List(Of ITradeCondition)
    Property Started() As Boolean
    Property Completed() As Boolean
    Property StartDate() As DateTime
    Property CompletedDate() As DateTime
    Property UnderlyerClose() As Single

#End Region

End Interface
