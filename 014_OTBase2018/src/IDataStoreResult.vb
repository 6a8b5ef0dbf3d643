' Describes one stored result, keyed by symbol, timeframe and Id, that can be written out and read
' back as binary.
Imports System.Runtime.InteropServices

<Guid("05CAE9E7-90D5-4541-BE27-1B832DB2D666")> _
Public Interface IDataStoreResult

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Integer
    ReadOnly Property Id As String
    ''' <summary>
    ''' FromBinary must read fields in exactly the order ToBinary writes them, or later reads land
    ''' on the wrong bytes.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oBin As System.IO.BinaryReader)

End Interface
