' Defines a named dynamic trend made of a formula, an optional symbol, timeframe and segment
' settings, a three-color scale and a value range. The manager loads, saves, compiles and edits
' trends, looks them up by name, and encodes timeframes to strings and back. GetColors and
' ExtractDrawInfo turn data into colors for display.
Option Strict On
Imports System.Runtime.InteropServices
Imports System.Drawing

<Guid("6ACFC18F-E5C6-4C28-B75D-C5F5D5D343B1")> _
Public Interface IDynamicTrend
    Property Name() As String
    Property Formula() As String
    Property UseSymbol() As Boolean
    Property Symbol() As String
    Property Timeframe() As Integer
    Property Segments() As Integer
    Property SegmentTimeframe() As Integer
    Property Method() As CIndicatorLibBase.enuDynamicTrendMethod
    Property LowColor() As Color
    Property MiddleColor() As Color
    Property HighColor() As Color
    Property SegmentsToDisplay() As Integer
    Property SegmentsToSortOn() As Integer
    Property DisplayNumericValues() As Boolean
    Property AutomaticScaling() As Boolean
    Property AutomaticBars() As Integer
    Property MinimumValue() As Single
    Property MaximumValue() As Single
    ''' <summary>
    ''' Takes both a main and a segment CNSDPBase, returns a Boolean, and passes back one ByRef
    ''' colors String and a sort value.
    ''' </summary>
    Function GetColors(ByVal oDP As CNSDPBase, ByVal oSegmentDP As CNSDPBase, ByRef sColors As String, ByRef fSortValue As Single) As Boolean
    Function ConvertValuesToColors(ByVal anValues() As Integer, ByRef anColors() As Integer) As Boolean
End Interface

<Guid("32676E49-C5C8-40DF-91F0-55A57D935F34")> _
Public Interface IDynamicTrendManager
    Property DefaultTrend() As String
    ReadOnly Property Trends() As IList(Of IDynamicTrend)
    ''' <summary>
    ''' Default indexer by name, so oManager(sName) reads as oManager.Trend(sName); TryGetTrend is
    ''' the Boolean-returning form of the same lookup.
    ''' </summary>
    Default ReadOnly Property Trend(ByVal sName As String) As IDynamicTrend
    Sub Load(ByVal sPath As String)
    Sub Save()
    Sub Compile()
    Sub Dispose()
    Function Edit() As Boolean
    Function TryGetTrend(ByVal sName As String, ByRef oTrend As IDynamicTrend) As Boolean
    Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
    ''' <summary>
    ''' Counterpart to CodeTimeframe: it returns a Boolean and writes the periodicity and
    ''' compression through ByRef arguments.
    ''' </summary>
    Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean
    ''' <summary>
    ''' nActiveCompression is Integer while CodeTimeframe takes a Short. Forwarding it there needs
    ''' CShort under Option Strict On, while a Short passed in here widens implicitly.
    ''' </summary>
    Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, _
                             ByVal sDynamicTrendData As String, ByRef bDisplayNumericValues As Boolean, _
                             ByRef anColors() As Integer, ByRef anValues() As Integer) As Integer
End Interface
