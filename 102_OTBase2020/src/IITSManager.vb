' Covers initializing, terminating, loading (optionally forced) and compiling ITS methods. It also
' gives settings and method views that take an entitlement flag, queries about the default method,
' and running a method on the right edge of an IOTLanbeTro.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices


<Guid("20987163-CE31-49BA-832C-9F87BE35EDC6")>
Public Interface IITSManager

#Region "Properties"

    Property UsePortSimTradesInATColumns() As Boolean

#End Region

#Region "Methods"

    Sub Initialize()
    Sub Terminate()
    Sub Load(ByVal bForce As Boolean)
    Function Compile() As Boolean
    Function EditSettings(ByVal bITSEntitled As Boolean) As Boolean
    Function ViewMethods(ByVal bITSEntitled As Boolean) As Boolean
    Sub ProfileOpened()
    Function IsDefaultMethodOptimized() As Boolean
    Function DefaultMethodHasRanking() As Boolean
    Function RunMethodOnRightEdge(ByVal oLanbeTro As IOTLanbeTro) As Boolean

#End Region

End Interface
