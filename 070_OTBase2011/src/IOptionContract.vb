'  Quote for an option on a particular date
'  Representation of an option
<System.Runtime.InteropServices.Guid("E0A4AEF5-824B-40F5-B0EF-5A43350F0FA3")> _
Public Interface IOptionContract

    ''' <summary>
    ''' Get or set the underlying option contract.
    ''' </summary>
    ''' <remarks></remarks>
    Property Contract() As IOption

    ''' <summary>
    ''' Get the bid.
    ''' </summary>
    ReadOnly Property Bid() As Single

    ''' <summary>
    ''' Get the ask.
    ''' </summary>
    ReadOnly Property Ask() As Single

    ''' <summary>
    ''' Get the open.
    ''' </summary>
    ReadOnly Property Open() As Single

    ''' <summary>
    ''' Get the high.
    ''' </summary>
    ReadOnly Property High() As Single

    ''' <summary>
    ''' Get the low.
    ''' </summary>
    ReadOnly Property Low() As Single

    ''' <summary>
    ''' Get the last.
    ''' </summary>
    ReadOnly Property Last() As Single

    ''' <summary>
    ''' Get the close.
    ''' </summary>
    ReadOnly Property PrevClose() As Single

    ''' <summary>
    ''' Get the Change.
    ''' </summary>
    ReadOnly Property Change() As Single

    ''' <summary>
    ''' Get the ChangePct.
    ''' </summary>
    ReadOnly Property ChangePct() As Single

    ''' <summary>
    ''' Get the current day's accumulated volume.
    ''' </summary>
    ReadOnly Property Volume() As Single

    ''' <summary>
    ''' Get the volume for the prior day.
    ''' </summary>
    ReadOnly Property PrevVolume() As Single

    ''' <summary>
    ''' Get the Open Interest.
    ''' </summary>
    ReadOnly Property OpenInterest() As Single

    ''' <summary>
    ''' Get the implied volatility.
    ''' </summary>
    ReadOnly Property IV() As Single

    ''' <summary>
    ''' Get the delta.
    ''' </summary>
    ReadOnly Property Delta() As Single

    ''' <summary>
    ''' Get the theta.
    ''' </summary>
    ReadOnly Property Theta() As Single

    ''' <summary>
    ''' Get the vega
    ''' </summary>
    ReadOnly Property Vega() As Single

    ''' <summary>
    ''' Get the gamma
    ''' </summary>
    ReadOnly Property Gamma() As Single

    ''' <summary>
    ''' Get the quote date.
    ''' </summary>
    ReadOnly Property [Date]() As Date

    ''' <summary>
    ''' Get the historical close.
    ''' </summary>
    Default ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ''' <summary>
    ''' Get the historical open.
    ''' </summary>
    ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ''' <summary>
    ''' Get the historical high.
    ''' </summary>
    ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ''' <summary>
    ''' Get the historical low.
    ''' </summary>
    ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ''' <summary>
    ''' Get the historical implied volatility.
    ''' </summary>
    ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ''' <summary>
    ''' Get the historical Open Interest.
    ''' </summary>
    ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ''' <summary>
    ''' Get the historical delta.
    ''' </summary>
    ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ''' <summary>
    ''' Get the historical gamma.
    ''' </summary>
    ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ''' <summary>
    ''' Get the historical theta.
    ''' </summary>
    ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
End Interface
