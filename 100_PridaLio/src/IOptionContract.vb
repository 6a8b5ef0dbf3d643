' Declares, under a fixed COM Guid, an option contract record: the IOption that describes it,
' read-only quote fields and Greeks with a last-update date, and indexed members that take a
' CNSDPBase data provider to give a theoretical last price or historical values by record number.
Imports System

<System.Runtime.InteropServices.Guid("D209B49F-5997-434B-9E4D-9C5494F9F6CE")> _
Public Interface IOptionContract

    ' (Contract Characteristics) 
    Property Contract() As IOption

    ' Fundamentals
    ReadOnly Property Bid() As Single
    ReadOnly Property Ask() As Single
    ReadOnly Property Open() As Single
    ReadOnly Property High() As Single
    ReadOnly Property Low() As Single
    ReadOnly Property Last() As Single
    ReadOnly Property PrevClose() As Single
    ReadOnly Property Change() As Single
    ReadOnly Property ChangePct() As Single
    ''' <summary>
    ''' Volume, PrevVolume and OpenInterest are Single, like the prices, rather than integer counts.
    ''' </summary>
    ReadOnly Property Volume() As Single
    ReadOnly Property PrevVolume() As Single
    ReadOnly Property OpenInterest() As Single

    ' Computations
    ReadOnly Property IV() As Single
    ReadOnly Property Delta() As Single
    ReadOnly Property Theta() As Single
    ReadOnly Property Vega() As Single
    ReadOnly Property Gamma() As Single

    ' Last update
    ReadOnly Property [Date]() As Date

    ' Theoretical Indicators
    ' generates theoretical data using Black & Scholes
    Default ReadOnly Property TheoreticalLast(ByVal oDp As CNSDPBase) As Single
    ' History available from BSV files
    ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ''' <summary>
    ''' Like HistClose, each Hist property is indexed by both a CNSDPBase and a record number nRec,
    ''' so one contract can give a different value for each provider and record.
    ''' </summary>
    ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
End Interface
