Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("B59758F6-3CC1-40D1-8750-06D50E9D6BD4")> _
Public Interface INSDataNotify
    ''' <summary>
    ''' NotifyBars carries no symbol type, so listeners cannot tell apart securities that differ
    ''' only by type.
    ''' </summary>
    ReadOnly Property Name() As String
    ' This event is fired when new data for a certain symbol, periodicity and compression are loaded
    ' It works in both directions: if it's passed to the NSSymbol class, then only the newly arrived data for
    ' the symbol is given; in the other direction, a (daily) data fetch job reports what all has been updated
    Sub NotifyBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface
