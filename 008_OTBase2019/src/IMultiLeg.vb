' Describes one leg with symbol, option contract, order action, price and quantity. Legs compare
' through IComparable, copy through Clone or CopyProperties, and persist through a BinaryWriter
' and BinaryReader pair. BinaryReader reads sequentially, so the two must use the same field order
' and types.
Option Strict On
Imports System.Runtime.InteropServices
Imports System.IO

<Guid("CA6D40DD-0071-4F6C-89C9-F1188BEDB2C3")> _
Public Interface IMultiLeg
    Inherits System.IComparable


    Function Clone() As IMultiLeg
    Sub CopyProperties(ByVal oMultiLegSource As IMultiLeg)
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

    Property Symbol() As String
    Property SymbolType() As enuSymbolType
    Property OptionContract() As IOption
    Property OrderAction() As IOrder.enuOrderAction
    Property LastPrice() As Double
    Property Quantity() As Single
End Interface
