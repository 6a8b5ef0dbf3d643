Imports System.IO
''' <summary>
''' Inherits IComparable, so lists of options sort through CompareTo.
''' </summary>
Public Interface IOption
    Inherits IComparable

    ' Methods
    Function Clone() As IOption
    ''' <summary>
    ''' Copies from oSource into this instance; Clone returns a new instance instead.
    ''' </summary>
    Sub CopyProperties(ByVal oSource As IOption)
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' This must read the same fields, in the same order and types, that ToBinary writes, or every
    ''' later field is read out of step.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader)

    ' The unique symbol for a contract
    Property Symbol() As String

    ' For framework tasks when OTs internal naming code changes
    Property OldSymbol() As String

    ' The underlying symbol.
    Property UnderlyingSymbol() As String

    ' true if specified type is call, false if option type is put.
    Property [Call]() As Boolean

    ' the strike price as provided by the broker.
    Property StrikePrice() As Single

    ' the expiration as provided by the broker.
    Property ExpirationDate() As Date

    ' The number of shares of the underlying for this contract. 100 for regular SPDR options.
    Property Unit() As Integer

    ' if it is not possible to get data for this contract from the vendor (FT providing normal synthetic option prices)
    Property IsFromRealChain() As Boolean

    Property [Type]() As enuOptionType

    ' regular contract. ie 3rd friday of month
    ReadOnly Property IsRegular() As Boolean

    ' a any weekly option period, be it the same term length as the monthly, or a different term
    ReadOnly Property IsWeekly() As Boolean

    ' a intraweek monday/wednesday fri/mon contract
    ReadOnly Property IsIntraWeek() As Boolean

    ' an SPDR weekly long term option roots as (D-J)
    ReadOnly Property IsQuarterly() As Boolean

End Interface
