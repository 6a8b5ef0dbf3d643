' Identifies a stored result by its symbol keys, timeframe and Id, and saves or loads itself
' through binary streams.
Option Strict On

<System.Runtime.InteropServices.Guid("275E7BA5-D676-4C3E-9D16-C306B4E0FCDD")> _
Public Interface IDataStoreResult

#Region " Properties "

    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ''' <summary>
    ''' Compression is Integer here but Short in many other signatures; a value above 32767, such as
    ''' 40000, overflows when converted into a Short parameter.
    ''' </summary>
    ReadOnly Property Compression() As Integer
    ReadOnly Property Id() As String

#Region " ToBinary/FromBinary "

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

    Sub FromBinary(ByVal oBin As System.IO.BinaryReader)

#End Region 'ToBinary/FromBinary
#End Region 'Properties

End Interface
