' One leg of a multi-leg order, holding symbol, option contract, order action, price and quantity.
' It can be compared, copied, and persisted through ToBinary and FromBinary.
Imports System.Runtime.InteropServices

<Guid("A88DCB52-FED8-4035-B884-25285B354A6F")> _
Public Interface IMultiLeg
    Inherits System.IComparable

    Function Clone() As IMultiLeg
    Sub CopyProperties(ByVal oMultiLegSource As IMultiLeg)
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Property Symbol() As String
    Property SymbolType() As enuSymbolType
    Property OptionContract() As IOption
    Property OrderAction() As IOrder.enuOrderAction
    Property LastPrice() As Double
    Property Quantity() As Single

End Interface
