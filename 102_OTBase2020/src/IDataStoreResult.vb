' Describes a stored result identified by symbol, country, exchange, symbol type, periodicity,
' compression and an Id. The result can be written to and read back from a binary stream.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports System.IO

<Guid("383A30DA-38A7-4301-B827-BD363B2CBC15")>
Public Interface IDataStoreResult

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Integer
    ReadOnly Property Id() As String
    ''' <summary>
    ''' FromBinary has to read the fields in the same order ToBinary writes them, because
    ''' BinaryReader has no field markers.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oBin As BinaryReader)

End Interface
