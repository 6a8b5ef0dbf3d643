' Callback contract for receivers of bar-arrival notices for a symbol, exchange and timeframe.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("7287B960-6514-4B55-9004-35AECB445E08")> _
Public Interface INSDataNotify

    ReadOnly Property Name() As String

    Sub NotifyBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

End Interface
