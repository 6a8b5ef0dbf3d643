' Defines the contract a results store must meet: identity properties naming the symbol, a
' GetResult lookup that yields a store for a given identity, and paired load and save members for
' typed values. Every Save member has a Load counterpart taking the same periodicity, compression,
' date and item key. DeleteItem uses that key too, while DeleteAll takes none.
Imports System

''' <summary>
''' Storage for one symbol's voting results. Each value is addressed by periodicity,
''' compression, date and item name.
''' </summary>
Public MustInherit Class CVotingResultBase

   Public MustOverride ReadOnly Property Symbol() As String

   Public MustOverride ReadOnly Property Country() As String

   Public MustOverride ReadOnly Property Exchange() As String

   Public MustOverride ReadOnly Property UniqueID() As String

   Public MustOverride ReadOnly Property SymbolType() As enuSymbolType

   ''' <summary>
   ''' Takes the same five identity values the properties expose, so a caller can reach another
   ''' symbol's store through any instance.
   ''' </summary>
   Public MustOverride Function GetResult(ByVal sUniqueId As String, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As CVotingResultBase

   ''' <summary>
   ''' Unlike SaveResults, which receives an explicit count, LoadResults has no count parameter and
   ''' reports through its Integer return.
   ''' </summary>
   Public MustOverride Function LoadResults(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef atResults() As TypeResult) As Integer

   ''' <summary>
   ''' The scalar loads return a Boolean and hand the value back through a ByRef parameter, whereas
   ''' LoadBinary returns the bytes directly.
   ''' </summary>
   Public MustOverride Function LoadDate(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef dValue As System.DateTime) As Boolean
   Public MustOverride Function LoadFloatArray(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef afValue() As Single) As Integer

   Public MustOverride Function LoadFloat(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef fValue As Single) As Boolean

   Public MustOverride Function LoadBoolean(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef bValue As Boolean) As Boolean

   Public MustOverride Function LoadBinary(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String) As Byte()

   Public MustOverride Sub DeleteAll()

   Public MustOverride Sub DeleteItem(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String)

   Public MustOverride Sub Dispose()

   Public MustOverride Sub SaveResults(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal nNumResults As Integer, ByRef atResults() As TypeResult)

   Public MustOverride Sub SaveDate(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal dValue As System.DateTime)
   Public MustOverride Sub SaveFloatArray(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByRef afValue() As Single)

   Public MustOverride Sub SaveFloat(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal fValue As Single)

   Public MustOverride Sub SaveBoolean(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal bValue As Boolean)

   Public MustOverride Sub SaveBinary(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dDate As Date, ByVal sItem As String, ByVal abyData() As Byte)
End Class
