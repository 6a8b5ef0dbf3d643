''' <summary>
''' Describes one option contract that can be cloned, copied from another, written to and read from
''' a binary stream, and ordered through IComparable. [Call] is bracketed because Call is a Visual
''' Basic keyword.
''' </summary>
Public Interface IOption
  Inherits IComparable

  Function Clone() As IOption
  Sub CopyProperties(ByVal oSource As IOption)

  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
  Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

  Property Symbol() As String
  Property OldSymbol() As String
  Property UnderlyingSymbol() As String
  Property [Call]() As Boolean
  Property StrikePrice() As Single
  Property ExpirationDate() As Date
  Property Unit() As Integer
  Property IsFromRealChain() As Boolean
  Property Type() As enuOptionType

  ReadOnly Property IsRegular() As Boolean
  ReadOnly Property IsWeekly() As Boolean
  ReadOnly Property IsIntraWeek() As Boolean
  ReadOnly Property IsQuarterly() As Boolean
End Interface
