' Keeps a set of IDynamicTrend definitions that can be reached as a list or by name. It has load,
' save, compile, edit and dispose steps. It also turns a periodicity and compression pair into a
' string code and back.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("91FF8EB3-244E-48CE-A0B6-F192A89CD989")> Public Interface IDynamicTrendManager
    Property DefaultTrend() As String
    ReadOnly Property Trends() As System.Collections.Generic.IList(Of IDynamicTrend)
    Default ReadOnly Property Trend(ByVal sName As String) As IDynamicTrend

    Sub Load(ByVal sPath As String)
    Sub Save()
    Sub Compile()
    Sub Dispose()
    Function Edit() As Boolean
    ''' <summary>
    ''' Hands the trend back through ByRef oTrend, and the Boolean tells whether sName matched one.
    ''' </summary>
    Function TryGetTrend(ByVal sName As String, ByRef oTrend As IDynamicTrend) As Boolean
    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    ''' <summary>
    ''' Reverses CodeTimeframe. Both timeframe parts come back ByRef, and the Boolean says whether
    ''' sCode decoded.
    ''' </summary>
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sDynamicTrendData As String, ByRef bDisplayNumericValues As Boolean, ByRef anColors() As Integer, ByRef anValues() As Integer) As Integer
End Interface
