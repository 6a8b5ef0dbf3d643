' Quote fields as single-bit flags, and field data types 0 to 7.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
<Guid("D56435A3-8C9E-43E7-8FB5-D30793F4AA01")> _
    Public Enum enuField
    ''' <summary>
    ''' Each field is its own power of two, from 1 up to 16777216, so a request can combine fields
    ''' with Or and test one with And.
    ''' </summary>
    enuFieldOpen = 1
    enuFieldHigh = 2
    enuFieldLow = 4
    enuFieldLast = 8
    enuFieldPrevClose = 16
    enuFieldBid = 32
    enuFieldAsk = 64
    enuFieldVolume = 128
    enuFieldOpenInt = 256
    enuFieldTradeSize = 512
    enuFieldBidSize = 1024
    enuFieldAskSize = 2048
    enuFieldBidExchange = 4096
    enuFieldAskExchange = 8192
    enuFieldTradeTime = 16384
    enuField52WeekHigh = 32768
    enuField52WeekLow = 65536
    enuFieldNet = 131072
    enuFieldNetPct = 262144
    enuFieldBidIndicator = 524288
    enuFieldSymbolType = 1048576
    enuFieldExLast = 2097152
    enuFieldClose = 4194304
    enuFieldBidTime = 8388608
    enuFieldAskTime = 16777216
    ''' <summary>
    ''' Int32.MaxValue, with all 31 low bits set, so it also covers bits that no field uses.
    ''' </summary>
    enuFieldAll = 2147483647

End Enum

<Guid("E2C54010-1B70-44DF-8720-06CE2317CB16")> _
Public Enum enuFieldType
  enuFieldTypeString = 0
  enuFieldTypeDate = 1
  enuFieldTypeBoolean = 2
  enuFieldTypeLong = 3
  enuFieldTypeSingle = 4
  enuFieldTypeDouble = 5
  enuFieldTypeBinary = 6 
  enuFieldTypeAutoPrune = 7
End Enum
