Option Strict On
Option Explicit On 

Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' Receives notifications when data is added to the charts or bars are added
''' </summary>
<Guid("2395D419-B955-43D6-8BD2-1BE1D3DC647C")> Public Interface INSDataNotify

    ReadOnly Property Name() As String

    ''' <summary>
    ''' Gets symbol, country and exchange but no symbol type, unlike most other calls here.
    ''' </summary>
    Sub NotifyBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface
