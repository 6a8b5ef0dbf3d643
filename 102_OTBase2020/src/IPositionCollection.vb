' Declares the COM-visible store of positions as IPositionManager entries, with per-account
' listings and counts. Entries are reachable by a five-part key of account, symbol, country,
' exchange and symbol type, or by a single ID string. SubPositions exposes IPosition objects as a
' generic list, and SubPositionsVB6 exposes them as an array.
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("E9628E16-A6C8-4BD2-A464-A5336C2AFCF9")>
Public Interface IPositionCollection
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsPosition(ByVal sID As String) As Boolean

    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    Function NumActive(ByVal sAccountName As String) As Integer
    Function NumPending(ByVal sAccountName As String) As Integer
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' The two Default overloads differ in parameter count, so oCollection(sID) and
    ''' oCollection(account, symbol, country, exchange, type) resolve to different lookups.
    ''' </summary>
    Default Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    Default Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As List(Of IPositionManager)
    ReadOnly Property SubPositions() As List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property NumPositions() As Integer
End Interface
