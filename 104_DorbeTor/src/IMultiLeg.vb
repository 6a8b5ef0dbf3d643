' Describes one leg of a multi-leg position: the instrument (symbol, symbol type and option
' contract) plus the order side, last price and quantity. Because it inherits IComparable, every
' implementation must also supply CompareTo, so arrays of legs can be sorted. Clone and
' CopyProperties give two ways to duplicate a leg. ToBinary and FromBinary persist a leg through a
' BinaryWriter/BinaryReader pair.
Option Infer Off

Imports System.Runtime.InteropServices

#Region "IMultiLeg"

<Guid("A02D7641-3ECA-43C8-9AE7-70A1DD0B33F2")> _
  Public Interface IMultiLeg
    Inherits IComparable

    ''--------------------------------------------------------------------------------------------------------
    '' COPY PROPERTIES
    ''--------------------------------------------------------------------------------------------------------
    Function Clone() As IMultiLeg
    Sub CopyProperties(ByVal oMultiLegSource As IMultiLeg)
    ''' <summary>
    ''' FromBinary has to read exactly what ToBinary wrote, in the same order and with the same
    ''' types, or a stored leg won't round-trip.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

#Region "Properties"

    ''--------------------------------------------------------------------------------------------------------
    '' PROPERTIES TO USE AS OPTION CONTRACT
    ''--------------------------------------------------------------------------------------------------------
    Property Symbol() As String
    Property SymbolType() As enuSymbolType
    Property OptionContract() As IOption
    ''--------------------------------------------------------------------------------------------------------
    '' ADDITIONAL PROPERTIES
    ''--------------------------------------------------------------------------------------------------------
    Property OrderAction() As IOrder.enuOrderAction
    Property LastPrice() As Double
    Property Quantity() As Single

#End Region

  End Interface

#End Region
