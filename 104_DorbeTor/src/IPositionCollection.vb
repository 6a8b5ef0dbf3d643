' Declares the store of open positions, held as IPositionManager groups that can be found either
' by a five-part account and instrument key or by a string ID. ContainsPosition and the default
' Position property each have an overload for either key. The SubPositions reads return the
' IPosition items one level below those groups, as lists or, in the VB6-suffixed forms, as arrays,
' while NumActive and NumPending count per account.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("2BEB888D-5370-4CE0-89DB-0A920CA88B2F")>
Public Interface IPositionCollection
#Region " Methods "
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)

    Function ContainsPosition(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function ContainsPosition(ByVal sID As String) As Boolean

    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)

    Function NumActive(ByVal sAccountName As String) As Integer
    Function NumPending(ByVal sAccountName As String) As Integer
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
#End Region

#Region " Properties "
    ''' <summary>
    ''' The two default properties overload on their parameters, so both oCollection(sID) and
    ''' oCollection(account, symbol, country, exchange, type) compile.
    ''' </summary>
    Default Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    Default Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As List(Of IPositionManager)

    ReadOnly Property SubPositions() As List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()

    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
#End Region
End Interface
