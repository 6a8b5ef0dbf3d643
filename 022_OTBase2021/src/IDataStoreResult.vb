' Read-only record of one stored data set (its symbol key, timeframe and Id), with ToBinary and
' FromBinary to persist it. Compression here is an Integer, not a Short.
Imports System.Runtime.InteropServices

<GuidAttribute("50B4F40F-32CA-4191-92C3-BD3FAD831E42")> _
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
