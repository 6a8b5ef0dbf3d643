Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.IO

''' <summary>
''' Groups positions under one account and underlying symbol. Inner positions are addressed by
''' symbol and symbol type only, because account, country and exchange are held at this level. The
''' three value functions receive an IOTUtility and ITelvoDexager from the caller instead of holding
''' them. FromBinary must read exactly what ToBinary writes, in the same order. IComparable lets
''' collections sort managers.
''' </summary>
<Guid("8B0F151C-88A8-4037-AAA2-4DE281DCE741")> _
Public Interface IPositionManager
    Inherits IComparable

    ' Create a binary version of the position manager
    Sub ToBinary(ByVal oWriter As BinaryWriter)

    ' Create a position manager from a binary version
    Sub FromBinary(ByVal oReader As BinaryReader)

    ' Make a copy of the given position manager
    Function Clone() As IPositionManager

    ' Copy all position manager properties
    Sub CopyProperties(ByVal oSource As IPositionManager)

    ' Clear everything
    Sub ClearPositions()

    ' Remove the specified item
    Sub RemovePosition(ByVal oPosition As IPosition)

    ' Find out whether or not the specified position exists in the list
    Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ' Create a Positions List per account (this is to be used in a read only format
    Function PositionsByType(ByVal nSymbolType As enuSymbolType) As List(Of IPosition)

    ' Add the specified Position or replace it if it exists
    Sub AddPosition(ByVal oPosition As IPosition)

    ' Get the number of active positions
    Function NumActive() As Integer

    ' Get the number of active positions
    Function NumPending() As Integer

    ' Get all sub positions values with optional filtering on symbol type
    Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double

    ' Get all sub long positions values with optional filtering on symbol type
    Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double

    ' Get all sub short positions values with optional filtering on symbol type
    Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double

    ' Get the unique set of symbols
    Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ' Property that allows set/get of the ID property
    Property ID() As String

    ' Property that allows set/get of the account name
    Property AccountName() As String

    ' Property that allows set/get of the underlying symbol
    Property Symbol() As String

    ' Property that allows set/get of the country of the underlyer
    Property Country() As String

    ' Property that allows set/get of the exchange of the underlyer
    Property Exchange() As String

    ' Property that allows set/get of the symbol type of the underlyer
    Property SymbolType() As enuSymbolType

    ' Property that allows set/get of the group ID
    Property Grouping() As String

    ' Default property that returns the specified positions(Set/Get access)
    Default Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition

    ' Get all active positions in the collection as a list
    ReadOnly Property Positions() As List(Of IPosition)

    ' Get the number of positions in the collection
    ReadOnly Property NumPositions() As Integer

    ' Get the number of positions in the collection
    ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer

End Interface
