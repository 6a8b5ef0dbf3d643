' Wraps an IOption with live chain values, greeks and historical series for COM. Live values take
' no arguments. Historical values are read through a CNSDPBase data object and a record index.
Imports System.Runtime.InteropServices
<Guid("ACC97341-62E0-4B0C-9828-141789688EF0")>
Public Interface IOptionContract
    ' Properties and Methods for the shared object model.
    Property Contract() As IOption

    ''''''''''''''' Real time data from chain ''''''''''''''''''''
    ReadOnly Property Bid() As Single
    ''' <summary>
    ''' All quote fields are Single, so they carry about seven significant digits.
    ''' </summary>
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
    ''' <summary>
    ''' Implied volatility for the contract as given by the chain.
    ''' </summary>
    ReadOnly Property IV() As Single

    ' Analytics
    ReadOnly Property Delta() As Single
    ''' <summary>
    ''' Greeks are read-only here and are declared as Single like the quotes.
    ''' </summary>
    ReadOnly Property Theta() As Single
    ReadOnly Property Vega() As Single
    ReadOnly Property Gamma() As Single
    ''''''''''''''''''''''''''

    ReadOnly Property [Date]() As DateTime

    ''''''''''''' Historical data '''''''''''''''
    Default ReadOnly Property HistClose(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ''' <summary>
    ''' Each historical property takes the same pair of arguments: the data object and the record
    ''' index. HistClose is the Default member, so indexing a contract as c(oDp, n) reads the close.
    ''' </summary>
    ReadOnly Property HistOpen(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistHigh(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistLow(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistIV(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ''' <summary>
    ''' Paired with the live OpenInterest value.
    ''' </summary>
    ReadOnly Property HistInterest(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single

    ' Analytics
    ReadOnly Property HistDelta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ReadOnly Property HistGamma(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    ''' <summary>
    ''' No historical vega is declared, unlike the live greeks.
    ''' </summary>
    ReadOnly Property HistTheta(ByVal oDp As CNSDPBase, ByVal nRec As Integer) As Single
    '''''''''''''''''''''''''''''''''''''''''''

End Interface
