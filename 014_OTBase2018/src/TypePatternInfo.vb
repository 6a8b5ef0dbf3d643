' Describes one detected chart pattern: its names and description, direction, strength, the date
' it occurred and how many bars ago.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("5C171E1D-B6D4-4062-AD64-60F518117375")> _
Public Structure TypePatternInfo
    <MarshalAs(UnmanagedType.BStr)> Public sPattern As String
    <MarshalAs(UnmanagedType.BStr)> Public sShortName As String
    <MarshalAs(UnmanagedType.BStr)> Public sDescription As String
    Public nDirection As enuPatternDirection
    Public nStrength As enuPatternPower
    Public dDate As Date
    Public nBarsAgo As Integer
End Structure
