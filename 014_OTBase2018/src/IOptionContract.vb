' Pairs an IOption contract with its current market figures and greeks. Historical values are read
' by passing a data provider and a record index.
Imports OTSDK

Imports System.Runtime.InteropServices


<Guid("72CD48DB-90CB-494A-B961-A63D9CE42712")> _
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
  ''' <summary>
  ''' Date is bracketed because it is a Visual Basic keyword.
  ''' </summary>
  ReadOnly Property [Date]() As Date

  ''' <summary>
  ''' Each Hist property takes a data provider and a record number, so one contract yields a
  ''' separate value for each record.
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
  ''' <summary>
  ''' As the Default property, TheoreticalLast lets a caller write oContract(oDp) without naming it;
  ''' Visual Basic allows a Default property only because this one takes a parameter.
  ''' </summary>
  Default ReadOnly Property TheoreticalLast(ByVal oDp As CNSDPBase) As Single

End Interface
