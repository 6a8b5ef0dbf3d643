' Declares a collection of IPositionManager objects keyed by string ID, with per-account queries,
' the contained IPosition items as Lists or COM-friendly arrays, and symbol identities returned
' through ByRef arrays by GetSymbols.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("931CAACD-BB10-493b-849A-ADC03B2F00B6")>
Public Interface IPositionHistCollection
    Sub ClearPositions()
    Sub RemovePosition(oPosition As IPositionManager)
    ''' <summary>
    ''' Unlike IPositionCollection, only the ID selects a manager here, and there is no NumActive or
    ''' NumPending.
    ''' </summary>
    Function ContainsPosition(sID As String) As Boolean
    Function PositionsByAccount(sAccountName As String) As List(Of IPositionManager)
    Sub AddPosition(oPosition As IPositionManager)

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
    Function GetSymbols(sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
End Interface
