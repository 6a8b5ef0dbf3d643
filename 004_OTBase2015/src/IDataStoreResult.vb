' Identifies one stored result by symbol, country, exchange, type, periodicity, compression and an
' Id string, and writes and reads it through a binary stream in matching order.
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

<Guid("09A8DF08-C5B3-40B9-BAD4-8C2533705D2D")> Public Interface IDataStoreResult
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Integer
    ReadOnly Property Id() As String
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oBin As BinaryReader)
End Interface
