' Describes one pattern occurrence: pattern, short name and description as BSTR strings, with
' direction, strength, date and bars-ago offset.
Imports System.Runtime.InteropServices

<Guid("B24B4F44-95B5-44FB-8894-5F55D05D5B9E")> _
Public Structure TypePatternInfo
    <MarshalAs(UnmanagedType.BStr)> Public sPattern As String
    <MarshalAs(UnmanagedType.BStr)> Public sShortName As String
    <MarshalAs(UnmanagedType.BStr)> Public sDescription As String
    Public nDirection As enuPatternDirection
    Public nStrength As enuPatternPower
    Public dDate As Date
    Public nBarsAgo As Integer
End Structure
