' Declares one interface, fixed by a COM Guid, whose single method sets the current world from a
' profile path.
Option Strict Off
Option Explicit On
Imports System
Imports System.Runtime.InteropServices
Imports System.Collections.Generic

<Guid("6E29E556-FD00-4B5B-A1EF-7A1CD5171784")> _
Public Interface IWorldManager
    Sub SetCurrentWorld(ByVal sProfilePath As String, ByVal bForceReload As Boolean)
End Interface
