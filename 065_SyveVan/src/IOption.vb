' Describes one option contract: its symbol, its underlying, the call flag, the strike, the expiry
' and the unit. It inherits IComparable for ordering. It can be cloned, copied from another
' IOption, and written to or read from a binary stream.
Imports System.IO

Public Interface IOption
    Inherits IComparable

    Function Clone() As IOption
    Sub CopyProperties(ByVal oSource As IOption)
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

    Property Symbol() As String
    Property OldSymbol() As String
    Property UnderlyingSymbol() As String
    ''' <summary>
    ''' The name is bracketed because Call is a reserved word in Visual Basic.
    ''' </summary>
    Property [Call]() As Boolean
    Property StrikePrice() As Single
    Property ExpirationDate() As DateTime
    Property Unit() As Integer
    Property IsFromRealChain() As Boolean
    Property Type() As enuOptionType
    ReadOnly Property IsRegular() As Boolean 'Regular expiration happens the third Saturday of the month
    ReadOnly Property IsWeekly() As Boolean
    ReadOnly Property IsQuarterly() As Boolean

End Interface
