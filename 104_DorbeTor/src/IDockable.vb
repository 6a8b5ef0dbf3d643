' A dockable form reports a name, an enuDockableFormId, its bounds and its current symbol key. It
' receives its symbol through Initialize and its position through Move.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("69F1D795-0BA8-4655-8075-987537740376")>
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

    ''' <summary>
    ''' Left, Top, Width and Height are read-only here, so within this interface Move is the only
    ''' way to change them, and it sets all four in one call.
    ''' </summary>
    Sub Move(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)

End Interface
