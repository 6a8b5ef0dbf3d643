''' <summary>
''' Describes one option contract with its quote, Greeks and date. Contract and Last are its only
''' settable properties. Historical values are read through parameterized properties that take a
''' data object and a record index. TheoreticalLast is the default property, so a caller can write
''' oContract(oDp) to read it.
''' </summary>
<System.Runtime.InteropServices.Guid("DF9AC859-2099-4814-85C9-1A6867BC0E66")> _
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

    Default ReadOnly Property TheoreticalLast(ByVal oDp As CNSDPBase) As Single

    ''' <summary>
    ''' Each Hist property takes the same CNSDPBase plus an Integer record index. These signatures
    ''' put no bound on nRec.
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
