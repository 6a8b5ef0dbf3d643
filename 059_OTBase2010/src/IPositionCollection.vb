' Declares a collection of IPositionManager objects, each reachable by its symbol identity within
' an account or by a string ID, with per-account queries. The contained IPosition items are
' exposed as Lists or, through the VB6 members, as arrays that COM callers can take. NumActive,
' NumPending and GetSymbols work per account, GetSymbols filling ByRef arrays.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("E1DEF870-69E6-4EAC-B3E7-49E550E8EE02")>
Public Interface IPositionCollection
    Sub ClearPositions()
    Sub RemovePosition(oPosition As IPositionManager)
    Function ContainsPosition(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As Boolean
    Function ContainsPosition(sID As String) As Boolean
    Function PositionsByAccount(sAccountName As String) As List(Of IPositionManager)
    Sub AddPosition(oPosition As IPositionManager)

    ''' <summary>
    ''' Overloaded default properties: four strings plus a symbol type select by identity and a lone
    ''' string selects by ID, so oPositions(sID) and oPositions(sAccount, sSymbol, sCountry,
    ''' sExchange, nType) bind to different members.
    ''' </summary>
    Default Property Position(sAccountName As String, sSymbol As String, sCountry As String, sExchange As String, nSymbolType As enuSymbolType) As IPositionManager
    Default Property Position(sID As String) As IPositionManager
    ReadOnly Property Positions As List(Of IPositionManager)
    ReadOnly Property SubPositions As List(Of IPosition)
    ReadOnly Property SubPositionsVB6 As IPosition()
    ReadOnly Property SubPositionsByAccount(sAccountName As String) As List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(sAccountName As String) As IPosition()
    'open plus closed
    ReadOnly Property NumPositions As Integer
    'open plus closed
    ReadOnly Property NumPositionsByAccount(sAccountName As String) As Integer
    Function NumActive(sAccountName As String) As Integer
    Function NumPending(sAccountName As String) As Integer
    Function GetSymbols(sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
End Interface
