' Listener that a named receiver implements to be told about bars for a symbol, country, exchange,
' periodicity and compression; no symbol type is passed.
Imports System.Runtime.InteropServices

<Guid("A98EDCD2-57ED-41A5-83AB-D1D67608F72B")> _
Public Interface INSDataNotify

    ReadOnly Property Name() As String

    Sub NotifyBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

End Interface
