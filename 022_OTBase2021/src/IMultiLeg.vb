Imports System.Runtime.InteropServices

<GuidAttribute("13E9BFD8-4860-4C10-B0D5-34EDCE9B23E6")> _
Public Interface IMultiLeg
    Inherits System.IComparable

    Function Clone() As IMultiLeg

    Sub CopyProperties(ByVal oMultiLegSource As IMultiLeg)

    ''' <summary>
    ''' FromBinary must read the same fields, in the same order and types, that ToBinary writes.
    ''' A binary stream carries no field names.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

#Region "Trigger Information"

    ' Symbol & symbol type.
    '
    Property Symbol() As String
    Property SymbolType() As enuSymbolType

    ' Option Contract
    '
    Property OptionContract() As IOption

    ' Order Action (Buy, Sell, Buy to Cover or Sell Short)
    '
    Property OrderAction() As IOrder.enuOrderAction

    ''' <summary>
    ''' LastPrice is a Double while Quantity is a Single.
    ''' </summary>
    Property LastPrice() As Double

    Property Quantity() As Single
#End Region

End Interface
