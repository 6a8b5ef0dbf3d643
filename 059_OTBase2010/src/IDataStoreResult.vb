' Identifies one stored data series by symbol key, periodicity, compression and a string Id, and
' persists itself through ToBinary and FromBinary.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("E7927A35-33D2-4407-AE70-D108B4A9C81F")> _
Public Interface IDataStoreResult
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    ReadOnly Property Periodicity() As enuPeriodicity
    ReadOnly Property Compression() As Integer
    ReadOnly Property Id() As String
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
End Interface
