' Defines a collection of IPositionManager objects, each found either by a five-part key (account,
' symbol, country, exchange and symbol type) or by a string ID. Removal takes the object rather
' than a key. SubPositions and SubPositionsVB6 return IPosition objects, one level below the
' managers in Positions, as a list and as an array.
Imports System.Runtime.InteropServices
<Guid("E7B28935-816C-4783-8635-448201FA29C2")> _
Public Interface IPositionCollection
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sAccountName As String, _
                       ByVal sSymbol As String, _
                       ByVal sCountry As String, _
                        ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsPosition(ByVal sID As String) As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As Generic.List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    ''' <summary>
    ''' NumActive and NumPending take an account name, unlike NumPositions, which counts without
    ''' one.
    ''' </summary>
    Function NumActive(ByVal sAccountName As String) As Integer
    Function NumPending(ByVal sAccountName As String) As Integer
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
    Property Position(ByVal sAccountName As String, _
                       ByVal sSymbol As String, _
                       ByVal sCountry As String, _
                        ByVal sExchange As String, _
                        ByVal nSymbolType As enuSymbolType) As IPositionManager

    Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As Generic.List(Of IPositionManager)
    ReadOnly Property SubPositions() As Generic.List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property NumPositions() As Integer
End Interface
