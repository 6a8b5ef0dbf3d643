' Describes one option contract: its current, old and underlying symbols, call or put side,
' strike, expiration, unit and type, and read-only classification flags. It also covers cloning,
' property copying, ordering through IComparable, and a matched ToBinary/FromBinary pair for
' stream persistence.
Imports System.IO

Public Interface IOption
  Inherits IComparable

  Function Clone() As IOption
  Sub CopyProperties(oSource As IOption)

  Sub ToBinary(oWriter As BinaryWriter)
  Sub FromBinary(oReader As BinaryReader)

  Property Symbol As String
  Property OldSymbol() As String
  Property UnderlyingSymbol() As String
  Property [Call]() As Boolean
  Property StrikePrice() As Single
  Property ExpirationDate() As Date
  Property Unit() As Integer
  Property IsFromRealChain() As Boolean
  Property Type() As enuOptionType
  ReadOnly Property IsRegular As Boolean
  ReadOnly Property IsWeekly As Boolean
  ReadOnly Property IsIntraWeek As Boolean
  ReadOnly Property IsQuarterly As Boolean
End Interface
