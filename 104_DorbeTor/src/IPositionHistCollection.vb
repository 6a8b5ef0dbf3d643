' Declares the store of historical positions, grouped as IPositionManager entries keyed only by
' string ID, unlike IPositionCollection, which also accepts an account and instrument key. The
' sub-position reads return the IPosition items below those entries, as lists or as arrays in the
' VB6-suffixed forms, and can filter by account or by underlying instrument with an optional start
' date.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("2CA7AC8B-E562-4280-A1F8-BEE732F69AF6")>
Public Interface IPositionHistCollection

#Region " Methods "
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)

    Function ContainsPosition(ByVal sID As String) As Boolean

    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)

    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
#End Region

#Region " Properties "
    Default Property Position(ByVal sID As String) As IPositionManager
    ReadOnly Property Positions() As List(Of IPositionManager)

    ReadOnly Property SubPositions() As List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()
    ''' <summary>
    ''' The two overloads of this read-only property differ only by the trailing dStartDate, so
    ''' callers choose whether to apply the date filter by passing or omitting it.
    ''' </summary>
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As List(Of IPosition)
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal dStartDate As Date) As List(Of IPosition)

    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Integer
#End Region
End Interface
