Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' FromBinary must read fields in exactly the order and types that ToBinary writes them, because a
''' binary stream carries no field markers; one mismatch misreads every later field.
''' </summary>
<Guid("FED310F1-9674-46BE-A33C-288DEED40E74")> Public Interface IDataStoreResult
    ''' Retrieves symbol of result
    ReadOnly Property Symbol() As String

    ''' Retrieves country of result
    ReadOnly Property Country() As String

    ''' Retrieves exchange of result
    ReadOnly Property Exchange() As String

    ''' Retrieves symbol type of result
    ReadOnly Property SymbolType() As enuSymbolType

    ''' Retrieves periodicity of result
    ReadOnly Property Periodicity() As enuPeriodicity

    ''' Retrieves compression of result
    ReadOnly Property Compression() As Integer

    ''' Retrieves requested ID
    ReadOnly Property Id() As String

    ''' Saves data to arbitrary writer
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    ''' Populates data from reader
    Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
End Interface
