' Declares one option contract's identity, copying, binary persistence and ordering. Inheriting
' IComparable lets contracts be sorted. Clone and CopyProperties duplicate one contract or
' overwrite one from another, and ToBinary and FromBinary write and read through BinaryWriter and
' BinaryReader. IOptionContract holds an IOption in Contract and adds quote fields, greeks and
' history accessors keyed by a CNSDPBase and a record index.
Option Strict On

Imports System.Runtime.InteropServices

Public Interface IOption
    Inherits IComparable

    Function Clone() As IOption
    ''' <summary>
    ''' Returns nothing and takes the source, so it acts on the receiving instance, while Clone
    ''' returns a new IOption.
    ''' </summary>
    Sub CopyProperties(ByVal oSource As IOption)
    ''' <summary>
    ''' BinaryReader has no field markers, so FromBinary must read fields in exactly the order
    ''' ToBinary writes them.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Property Symbol() As String
    Property OldSymbol() As String
    Property UnderlyingSymbol() As String
    ''' <summary>
    ''' Brackets are required because Call is a VB keyword; [Type] below is bracketed for the same
    ''' reason.
    ''' </summary>
    Property [Call]() As Boolean
    Property StrikePrice() As Single
    Property ExpirationDate() As Date
    Property Unit() As Integer
    Property IsFromRealChain() As Boolean
    Property [Type]() As enuOptionType
    ''' <summary>
    ''' These three flags are read-only, so an implementation derives them rather than letting
    ''' callers set them.
    ''' </summary>
    ReadOnly Property IsRegular() As Boolean
    ReadOnly Property IsWeekly() As Boolean
    ReadOnly Property IsQuarterly() As Boolean
End Interface

<GuidAttribute("038B2B64-3143-4CF5-8909-D5AAC90996F3")> _
Public Interface IOptionContract
    ''' <summary>
    ''' Contract is settable while every quote and greek is read-only, so only the identity can be
    ''' swapped from outside.
    ''' </summary>
    Property Contract() As IOption
    ReadOnly Property Bid() As Single
    ReadOnly Property Ask() As Single
    ReadOnly Property Open() As Single
    ReadOnly Property High() As Single
    ReadOnly Property Low() As Single
    ReadOnly Property Last() As Single
    ReadOnly Property PrevClose() As Single
    ReadOnly Property Change() As Single
    ReadOnly Property ChangePct() As Single
    ReadOnly Property Volume() As Single
    ReadOnly Property PrevVolume() As Single
    ReadOnly Property OpenInterest() As Single
    ReadOnly Property IV() As Single
    ReadOnly Property Delta() As Single
    ReadOnly Property Theta() As Single
    ReadOnly Property Vega() As Single
    ReadOnly Property Gamma() As Single
    ReadOnly Property [Date]() As DateTime

    ''' <summary>
    ''' Default property: for a contract c, c(oDp) reads TheoreticalLast for that CNSDPBase.
    ''' </summary>
    ReadOnly Default Property TheoreticalLast(ByVal oDp As CNSDPBase) As Single


    ''' <summary>
    ''' Each historical accessor takes the CNSDPBase plus a record index nRec and returns a Single.
    ''' </summary>
    ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

End Interface
