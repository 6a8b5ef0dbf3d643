Imports System
Imports System.IO

''' <summary>
''' Inherits IComparable, so implementations must supply CompareTo(Object), which default sorting of
''' options relies on.
''' </summary>
Public Interface IOption
    Inherits IComparable

    Function Clone() As IOption
    Sub CopyProperties(ByVal oSource As IOption)

#Region "Serialization"

    ''' <summary>
    ''' BinaryReader has no field markers, so FromBinary must read exactly the fields, types and
    ''' order that ToBinary writes.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

#End Region

    ' Option Contract ////////////////////////////////////////////////////////////////
    Property Symbol() As String
    Property OldSymbol() As String

    ' Underlying
    Property UnderlyingSymbol() As String
    ' Call or Put
    Property [Call]() As Boolean        ' true if it's a call, false if it's a put
    Property StrikePrice() As Single    ' strike price
    Property ExpirationDate() As Date   ' expiration date
    Property Unit() As Integer

    ' Indicates whether contract is from historical chain or not.
    Property IsFromRealChain() As Boolean

    ' Type of option
    Property Type() As enuOptionType

    ReadOnly Property IsRegular() As Boolean
    ReadOnly Property IsWeekly() As Boolean
    ReadOnly Property IsQuarterly() As Boolean
End Interface
