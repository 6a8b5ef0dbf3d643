' Contract for a dockable form with an enuDockableFormId, screen bounds and the symbol it
' displays.
Imports System.Runtime.InteropServices

<Guid("BD6F94BB-EEC2-4687-A384-34D9F4B77D1E")> _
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

    ''' <summary>
    ''' Initialize takes the same four symbol keys that the read-only properties report, and Move
    ''' takes the four bounds.
    ''' </summary>
    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
    Sub Move(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
End Interface
