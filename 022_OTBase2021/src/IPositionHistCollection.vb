' Mirrors IPositionCollection for history, but a manager can only be found by its string ID: there
' is no five-part key, no NumActive or NumPending, and Position takes the ID alone. The list and
' array forms of SubPositions match the live collection.
Imports System.Runtime.InteropServices
<Guid("C9ED0E32-4F3C-432F-BF40-F7BD45929FF2")> Public Interface IPositionHistCollection
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sID As String) As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As Generic.List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As Generic.List(Of IPositionManager)
    ReadOnly Property SubPositions() As Generic.List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property NumPositions() As Integer
End Interface
