' Listener with a Name that receives NotifyBars calls naming symbol, country, exchange,
' periodicity and compression; no symbol type is passed.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("B6A5D876-F3A0-4013-8310-B8A359E9940E")>
Public Interface INSDataNotify

#Region "Properties"

    ReadOnly Property Name() As String

#End Region

    Sub NotifyBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface
