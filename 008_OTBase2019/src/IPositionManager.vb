Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization

''' <summary>
''' Represents the position manager object used for managing positions with the same underlyer on one account
''' </summary>
<Guid("79B6FA43-C3B5-4A7A-A247-E836741B582F")>
Public Interface IPositionManager
    Inherits IComparable

    ''' <summary>
    ''' Writes the object to the binary stream.
    ''' </summary>
    ''' <param name="oWriter"></param>
    ''' <remarks></remarks>
    Sub ToBinary(ByVal oWriter As BinaryWriter)

    ''' <summary>
    ''' Reads the object from binary stream
    ''' </summary>
    ''' <param name="oReader"></param>
    ''' <remarks></remarks>
    Sub FromBinary(ByVal oReader As BinaryReader)

    ''' <summary>
    ''' Returns cloned object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Clone() As IPositionManager

    ''' <summary>
    ''' Copies properties from the source
    ''' </summary>
    ''' <param name="oSource"></param>
    ''' <remarks></remarks>
    Sub CopyProperties(ByVal oSource As IPositionManager)

    ''' <summary>
    ''' Clears the positions from the collection
    ''' </summary>
    ''' <remarks></remarks>
    Sub ClearPositions()

    ''' <summary>
    ''' Removes an element from the list
    ''' </summary>
    ''' <param name="oPosition">Position manager to remove</param>
    ''' <remarks></remarks>
    Sub RemovePosition(ByVal oPosition As IPosition)

    ''' <summary>
    ''' Returns true if the position with specified symbol and type exists
    ''' </summary>
    ''' <param name="sSymbol">string specifying the position symbol</param>
    ''' <param name="nSymbolType">symbol type of the position</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean

    ''' <summary>
    ''' Returns an array of positions of the defined type
    ''' </summary>
    ''' <param name="nSymbolType">symbol type of the position</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function PositionsByType(ByVal nSymbolType As enuSymbolType) As List(Of IPosition)

    ''' <summary>
    ''' Adds an element to the list; Key for the element is formed from the position's 'Symbol' and SymbolType' properties.
    ''' </summary>
    ''' <param name="oPosition">Position manager to add</param>
    ''' <remarks></remarks>
    Sub AddPosition(ByVal oPosition As IPosition)

    ''' <summary>
    ''' Returns the number of fully or partially closed positions.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function NumActive() As Integer

    ''' <summary>
    ''' Returns the number of pending positions.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function NumPending() As Integer

    ''' <summary>
    ''' All three value methods take an IOTUtility and an ITelvoDexager on each call, so a result
    ''' reflects the data those objects hold at that moment. This contract does not state whether
    ''' AllPositionsValue equals LongPositionsValue plus ShortPositionsValue, or what sign a short
    ''' value carries. Check the implementation before adding or netting the three results.
    ''' </summary>
    Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    ''' <summary>
    ''' Long side only; IPosition.AggregateQuantity is positive for long positions.
    ''' </summary>
    Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    ''' <summary>
    ''' Short side only; IPosition.AggregateQuantity is negative for short positions.
    ''' </summary>
    Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double


    ''' <summary>
    ''' Returns lists of unique symbols traded in managed positions.
    ''' </summary>
    ''' <param name="asSymbols"></param>
    ''' <param name="anSymbolTypes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ''' <summary>
    ''' Gets or sets the position manager ID.
    ''' </summary>
    ''' <remarks></remarks>
    Property ID() As String

    ''' <summary>
    ''' Gets or sets account to which position belongs.
    ''' </summary>
    ''' <remarks></remarks>
    Property AccountName() As String

    ''' <summary>
    ''' Gets or sets the symbol of the position.
    ''' </summary>
    ''' <remarks></remarks>
    Property Symbol() As String

    ''' <summary>
    ''' Gets or sets symbol country.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Country() As String

    ''' <summary>
    ''' Gets or sets symbol exchange.
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Property Exchange() As String

    ''' <summary>
    ''' Gets or sets the type of symbol.
    ''' </summary>
    ''' <remarks></remarks>
    Property SymbolType() As enuSymbolType

    ''' <summary>
    ''' Grouping property
    ''' </summary>
    ''' <remarks></remarks>
    Property Grouping() As String

    ''' <summary>
    ''' Exposes elements of the sorted list.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition

    ''' <summary>
    ''' Returns an array of managed positions.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property Positions() As List(Of IPosition)

    ''' <summary>
    ''' Returns a list of managed positions sorted from short to long positions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property PositionsShortFirst() As List(Of IPosition)

    ''' <summary>
    ''' Returns number of the positions in the object.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property NumPositions() As Integer

    ''' <summary>
    ''' Returns the number of positions per financial instrument type
    ''' </summary>
    ''' <param name="nSymbolType"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer

End Interface
