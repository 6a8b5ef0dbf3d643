' Contract for a dockable form that reports its name, id, bounds and shown symbol. Initialize sets
' the symbol, and Move sets left, top, width and height in one call.
Imports System.Runtime.InteropServices

<GuidAttribute("B913254B-013C-40DF-A559-C622B01A68DC")> _
Public Interface IDockable
    ReadOnly Property Name() As String
    ReadOnly Property Id() As enuDockableFormId
    ReadOnly Property Left() As Integer
    ReadOnly Property Top() As Integer
    ReadOnly Property Width() As Integer
    ReadOnly Property Height() As Integer
    ReadOnly Property Symbol() As String
    ReadOnly Property Country() As String
    ReadOnly Property Exchange() As String
    ReadOnly Property SymbolType() As enuSymbolType
    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Move(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
End Interface
