Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' This interface is for notifying other objects when intraday data is used.
<Guid("0415E12B-8DBE-4434-9743-BFE6C4FDD133")> Public Interface INSDataNotify
    ''' <summary>
    ''' NotifyBars identifies a symbol only by symbol, country and exchange, with no enuSymbolType,
    ''' so two symbols that differ only in type cannot be told apart here.
    ''' </summary>
    ReadOnly Property Name() As String

    ''' New bars have been entered and old ones blew up
    ''' <remarks>Time entered is between progressive bars where price should gradually be raising - or - time blew up and data has changed from one bar to another</remarks>
    Sub NotifyBars(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

End Interface
