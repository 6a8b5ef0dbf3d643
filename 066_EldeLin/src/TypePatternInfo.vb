' One detected pattern: its names and description, its direction and strength, and when it
' occurred, given both as a date and as a count of bars ago.
Imports System.Runtime.InteropServices

<Guid("56D15834-8E3E-4EBD-8619-2935A8F6FE13")> _
    Public Structure TypePatternInfo
    <MarshalAs(UnmanagedType.BStr)> Public sPattern As String
    <MarshalAs(UnmanagedType.BStr)> Public sShortName As String
    <MarshalAs(UnmanagedType.BStr)> Public sDescription As String
    Public nDirection As enuPatternDirection
    Public nStrength As enuPatternPower
    Public dDate As Date
    Public nBarsAgo As Integer
End Structure
