Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

'-------------------------------------------------------------------------------
' IDataStoreResult
'-------------------------------------------------------------------------------
' This interface is used to hold all the data pertaining to a particular
' chart.  For intraday charts, this means that only the raw ticks are stored.
' From the raw ticks, various time periods can be derived, and only THEN
' is memory used to store data points.  
'-------------------------------------------------------------------------------
<Guid("930EADA0-40A4-409B-8EFE-3F0DBDC15181")> Public Interface IDataStoreResult

    '-------------------------------------------------------------------------------
    ' Symbol Properties
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType

    ' Period properties
    ReadOnly Property Periodicity() As enuPeriodicity
    ''' <summary>
    ''' Compression is an Integer here but a Short in most other interfaces. Any value above 32767
    ''' would not fit back into those.
    ''' </summary>
    ReadOnly Property Compression() As Integer
    ReadOnly Property Id() As String

    '-----------------------------------------------------------------------------------
    ' Serialization
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    ''' <summary>
    ''' FromBinary must consume exactly what ToBinary writes, in the same order.
    ''' </summary>
    Sub FromBinary(ByVal oBin As System.IO.BinaryReader)

End Interface
