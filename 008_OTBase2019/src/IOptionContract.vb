''' <summary>
''' Pairs an IOption with its market snapshot: bid, ask, OHLC, change, volume, open interest, IV and
''' greeks. Historical values are read through properties that take a CNSDPBase and a record index.
''' Only Contract and Last are writable; every other snapshot value is read-only through this
''' interface.
''' </summary>
<System.Runtime.InteropServices.Guid("29CD3D05-A924-4504-9C7F-19F29A4F5336")>
Public Interface IOptionContract
  Property Contract() As IOption

  ReadOnly Property Bid() As Single
  ReadOnly Property Ask() As Single
  ReadOnly Property Open() As Single
  ReadOnly Property High() As Single
  ReadOnly Property Low() As Single
  Property Last() As Single
  ReadOnly Property PrevClose() As Single
  ReadOnly Property Change As Single
  ReadOnly Property ChangePct As Single
  ReadOnly Property Volume() As Single
  ReadOnly Property PrevVolume() As Single
  ReadOnly Property OpenInterest() As Single
  ReadOnly Property IV() As Single
  ReadOnly Property Delta() As Single
  ReadOnly Property Theta() As Single
  ReadOnly Property Vega() As Single
  ReadOnly Property Gamma() As Single
  ReadOnly Property [Date]() As Date

  ''' <summary>
  ''' As the default property, contract(dp) reads TheoreticalLast for that CNSDPBase without naming
  ''' the property.
  ''' </summary>
  Default ReadOnly Property TheoreticalLast(oDp As CNSDPBase) As Single

  ReadOnly Property HistClose(oDp As CNSDPBase, nRec As Integer) As Single
  ReadOnly Property HistOpen(oDp As CNSDPBase, nRec As Integer) As Single
  ReadOnly Property HistHigh(oDp As CNSDPBase, nRec As Integer) As Single
  ReadOnly Property HistLow(oDp As CNSDPBase, nRec As Integer) As Single
  ReadOnly Property HistIV(oDp As CNSDPBase, nRec As Integer) As Single
  ReadOnly Property HistInterest(oDp As CNSDPBase, nRec As Integer) As Single
  ReadOnly Property HistDelta(oDp As CNSDPBase, nRec As Integer) As Single
  ReadOnly Property HistGamma(oDp As CNSDPBase, nRec As Integer) As Single
  ReadOnly Property HistTheta(oDp As CNSDPBase, nRec As Integer) As Single

End Interface
