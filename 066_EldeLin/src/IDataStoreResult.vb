' Contract for a stored result identified by symbol, country, exchange, symbol type, periodicity,
' compression and Id, with binary save and load.
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("B134AF97-C9CA-4722-B966-70B6EE1F24B4")> _
Public Interface IDataStoreResult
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
