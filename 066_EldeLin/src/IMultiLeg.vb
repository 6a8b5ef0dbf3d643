Imports System.Runtime.InteropServices

''' <summary>
''' Represents single leg in a multileg instrument.
''' Concrete class will implement this interface.
''' </summary>
''' <remarks></remarks>
<Guid("BA077BFA-0BBA-4EAC-981F-BCEB2AB7D535")> _
Public Interface IMultiLeg
    Inherits IComparable

    ' Redesign: First step - more variables were added to support MultilegPrice. 
    ' Currently only OptionContract is supported. 
    ' Redesign: Second step - added functions to create clone and properties copy

    ' Functions
    Function Clone() As IMultiLeg
    Sub CopyProperties(ByVal oMultiLegSource As IMultiLeg)

    '----- Serialization ----------------
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    ''' <summary>
    ''' FromBinary must read exactly the fields ToBinary writes, in the same order and types. Any
    ''' mismatch shifts every later value read from the stream.
    ''' </summary>
    Sub FromBinary(ByVal oReader As IO.BinaryReader)

    ' Properties
    Property Symbol As String
    Property SymbolType As enuSymbolType
    Property OptionContract As IOption
    Property OrderAction As IOrder.enuOrderAction
    Property LastPrice As Double
    ''' <summary>
    ''' Quantity is a Single, so a leg can carry a fractional quantity.
    ''' </summary>
    Property Quantity As Single ' Quantity of instrument for single leg

End Interface
