' Declares a store of historical position managers. It is shaped like IPositionCollection but
' keyed only by ID string: ContainsPosition and the default Position property have no five-part
' key overload, and there are no active or pending counts.
Imports System.Runtime.InteropServices

<Guid("63F909D6-FD3C-47ED-B20F-C16C28B0BA6E")> Public Interface IPositionHistCollection
    '==========================================================================================================
    '= Methods
    '==========================================================================================================
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sID As String) As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, _
            ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    '==========================================================================================================
    '= Properties
    '==========================================================================================================
    Default Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As List(Of IPositionManager)
    ReadOnly Property SubPositions() As List(Of IPosition)
    ''' <summary>
    ''' The VB6 variants return arrays rather than List(Of IPosition), because generic types are not
    ''' visible to COM.
    ''' </summary>
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()
    ''' <summary>
    ''' SubPositionsByUnderlyer is overloaded, and Visual Basic chooses the second form, which adds
    ''' dStartDate, when six arguments are passed. Both forms are read-only properties with
    ''' parameters, so they are read with index syntax.
    ''' </summary>
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, _
            ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IPosition)
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, _
            ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
            ByVal dStartDate As Date) As List(Of IPosition)
    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
End Interface
