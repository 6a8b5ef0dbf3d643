' Declares a priced option. Contract holds the IOption terms, and read-only members give the
' quote, change, volume, open interest, implied volatility and Greeks. Only Contract and Last can
' be set. Historical values are read through indexed properties that take a data provider and a
' record index.
Imports System.Runtime.InteropServices
<Guid("99FE7C85-A08B-4702-AD1B-69D1B4AA5A28")> _
Public Interface IOptionContract
    Property Contract() As IOption
    ReadOnly Property Bid() As Single
    ReadOnly Property Ask() As Single
    ReadOnly Property Open() As Single
    ReadOnly Property High() As Single
    ReadOnly Property Low() As Single
    Property Last() As Single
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
    ''' This is the Default property, so in Visual Basic oContract(oDp) reads TheoreticalLast
    ''' without naming it.
    ''' </summary>
    Default ReadOnly Property TheoreticalLast(ByVal oDp As CNSDPBase) As Single
    ''' <summary>
    ''' Every Hist member needs both a data provider and nRec, so the same contract can give
    ''' different values for different providers.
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
