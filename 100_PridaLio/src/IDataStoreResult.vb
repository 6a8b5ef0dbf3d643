' Describes a stored result tied to one symbol and timeframe, identified by a string Id and
' written or read in binary.
Option Explicit On

Imports System.Runtime.InteropServices

<Runtime.InteropServices.Guid("CBA15B4F-1C03-4A1F-AE2A-88162FF90F89")>
Public Interface IDataStoreResult
  ReadOnly Property Symbol As String
  ReadOnly Property Country As String
  ReadOnly Property Exchange As String
  ReadOnly Property SymbolType As enuSymbolType
  ReadOnly Property Periodicity As enuPeriodicity
  ''' <summary>
  ''' An Integer here, while other interfaces use Int16, so passing it to them needs a narrowing
  ''' conversion.
  ''' </summary>
  ReadOnly Property Compression As Integer

  ReadOnly Property Id As String
  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
  Sub FromBinary(ByVal oBin As System.IO.BinaryReader)

End Interface
