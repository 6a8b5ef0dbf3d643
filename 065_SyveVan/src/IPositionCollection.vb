' Holds position managers for many accounts, addressed by a five-part account and instrument key
' or by a string ID, and flattens them into the individual positions they contain, as lists or
' arrays, overall or per account.
Option Strict On
Option Explicit On 

Imports System.Collections.Generic
Imports System.Runtime.InteropServices

<Guid("67DCA3BC-B993-4DB2-AF35-089443F05BD9")> _
Public Interface IPositionCollection
    ' Functions to manipulate positions
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPositionManager)
    ''' <summary>
    ''' Two lookup forms run through this interface, the five-part key and the sID string, and the
    ''' default Position property is overloaded the same two ways.
    ''' </summary>
    Function ContainsPosition(ByVal sAccountName As String, _
                              ByVal sSymbol As String, ByVal sCountry As String, _
                              ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) _
            As Boolean
    Function ContainsPosition(ByVal sID As String) _
            As Boolean
    Function PositionsByAccount(ByVal sAccountName As String) As List(Of IPositionManager)
    Sub AddPosition(ByVal oPosition As IPositionManager)
    Function NumActive(ByVal sAccountName As String) As Integer
    Function NumPending(ByVal sAccountName As String) As Integer
    ''' <summary>
    ''' Returns four parallel ByRef arrays, one per key part, plus an Integer result; being ByRef,
    ''' each array can be replaced by a new one in the caller's variable.
    ''' </summary>
    Function GetSymbols(ByVal sAccountName As String, ByRef asSymbols() As String, ByRef asCountries() As String, _
                        ByRef asExchanges() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ' Properties to access in-trade positions
    Default Property Position(ByVal sAccountName As String, ByVal sSymbol As String, ByVal sCountry As String, _
                              ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IPositionManager
    ''' <summary>
    ''' Being Default, this lets callers write collection(sID) without naming Position, and the
    ''' five-key overload works the same way.
    ''' </summary>
    Default Property Position(ByVal sID As String) As IPositionManager

    ReadOnly Property Positions() As List(Of IPositionManager)
    ''' <summary>
    ''' Goes one level down from managers to the IPosition items they hold, as a List; the next
    ''' property gives the same items as an array.
    ''' </summary>
    ReadOnly Property SubPositions() As List(Of IPosition)
    ReadOnly Property SubPositionsVB6() As IPosition()
    ReadOnly Property SubPositionsByAccount(ByVal sAccountName As String) As List(Of IPosition)
    ReadOnly Property SubPositionsByAccountVB6(ByVal sAccountName As String) As IPosition()
    ReadOnly Property NumPositions() As Int32
    ReadOnly Property NumPositionsByAccount(ByVal sAccountName As String) As Int32
End Interface
