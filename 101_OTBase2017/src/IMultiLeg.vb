' Describes one leg of a multi-leg order: symbol, option contract, order action, quantity and last
' price. It supports cloning, property copying and binary save and load. Legs are IComparable, so
' they can be ordered.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("C27D56C7-5C2E-4201-AFA5-15E697DB934F")> Public Interface IMultiLeg : Inherits IComparable

    Function Clone() As IMultiLeg
    Sub CopyProperties(ByVal oMultiLegSource As IMultiLeg)
	
	  Sub ToBinary(oWriter as System.IO.BinaryWriter)
	  Sub FromBinary(oReader as System.IO.BinaryReader)    
	
    Property Symbol() As String
    Property SymbolType() As enuSymbolType
    Property OptionContract() As IOption
    Property OrderAction() As IOrder.enuOrderAction

    Property LastPrice() As Double
    Property Quantity() As Single

End Interface
