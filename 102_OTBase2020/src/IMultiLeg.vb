' Describes one leg: symbol, type, option contract, order action, last price and quantity, with
' cloning, property copying and binary round-tripping. FromBinary has to read fields in the order
' ToBinary writes them.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.IO


<Guid("A6338B01-0936-4926-A42D-7125DAFA04BD")>
Public Interface IMultiLeg
    Inherits System.IComparable

#Region "Methods"

    Function Clone() As IMultiLeg
    Sub CopyProperties(ByVal oMultiLegSource As IMultiLeg)
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

#End Region

#Region "Properties"

    Property Symbol() As String
    Property SymbolType() As enuSymbolType
    Property OptionContract() As IOption
    Property OrderAction() As IOrder.enuOrderAction
    Property LastPrice() As Double
    Property Quantity() As Single

#End Region


End Interface
