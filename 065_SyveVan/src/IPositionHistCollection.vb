' Holds historical position managers, addressed only by string ID, and flattens them into their
' individual positions overall, per account or per underlyer, as lists or arrays.
Option Strict On
Option Explicit On 

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("70BCC678-8AA8-4345-BFE3-C5F5605DF8E6")> _
Public Interface IPositionHistCollection

    ' Functions to manipulate positions
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    ''' <summary>
    ''' Unlike the live-position collection, there is no five-part key lookup here; the sID string
    ''' is the only way to address a single manager.
    ''' </summary>
    Function ContainsPosition(ByVal sID As String) As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    ''' <summary>
    ''' Gives the same four parallel ByRef arrays and Integer result as GetSymbols in the live
    ''' collection, for one account.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, _
                        ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ' Properties to access in-trade positions
    Default Property Position(ByVal sID As String) As IPositionManager

    ReadOnly Property Positions() As List(Of IPositionManager)
    ReadOnly Property SubPositions() As List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()
    ''' <summary>
    ''' A parameterised read-only property taking a five-part key and returning a List, so several
    ''' positions can come back for one key.
    ''' </summary>
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                                      ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) _
                                      As List(Of IPosition)

    ''' <summary>
    ''' Overload that adds dStartDate; that extra Date is all that separates it from the
    ''' five-argument form above.
    ''' </summary>
    ReadOnly Property SubPositionsByUnderlyer(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                                              ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                                              ByVal dStartDate As Date) As List(Of IPosition)

    ReadOnly Property NumPositions() As Int32
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Int32

End Interface
