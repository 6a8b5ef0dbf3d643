' Declares the account-wide position store. It holds IPositionManager objects, each addressable
' either by an ID string or by account, symbol, country, exchange and symbol type. The
' SubPositions family returns IPosition objects instead of managers, either for all accounts or
' filtered to one.
Imports System.Runtime.InteropServices

<Guid("37F73FC0-56F8-446B-AF34-C12B04B289CA")> Public Interface IPositionCollection
    '==========================================================================================================
    '= Methods
    '==========================================================================================================
    Sub ClearPositions()
    ''' <summary>
    ''' RemovePosition takes the manager object itself, while ContainsPosition and the default
    ''' Position property accept either the five-part key or an ID.
    ''' </summary>
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsPosition(ByVal sID As String) As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    ''' <summary>
    ''' NumActive and NumPending are counts for one account.
    ''' </summary>
    Function NumActive(ByVal sAccountName As String) As Integer
    Function NumPending(ByVal sAccountName As String) As Integer
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, _
            ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    '==========================================================================================================
    '= Properties
    '==========================================================================================================
    Default Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
            ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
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
    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
End Interface
