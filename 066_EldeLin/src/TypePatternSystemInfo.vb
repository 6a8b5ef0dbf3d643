' Names a system, with its starting record and a pattern strength.
Imports System.Runtime.InteropServices

<Guid("91894887-D394-4C07-BC01-FFC56EA59C85")> _
Public Structure TypePatternSystemInfo
    <MarshalAs(UnmanagedType.BStr)> Public sSystem As String
    Public nStartRec As Integer
    Public nStrength As enuPatternPower
End Structure
