' Describes one pattern: its names and description, direction, strength, date, and how many bars
' ago it occurred. Strings are marshaled as BSTR.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("29D9110A-7282-4DD5-B92F-8F74735243EA")> Public Structure TypePatternInfo
    <MarshalAs(UnmanagedType.BStr)> Dim sPattern As String
    <MarshalAs(UnmanagedType.BStr)> Dim sShortName As String
    <MarshalAs(UnmanagedType.BStr)> Dim sDescription As String
    Dim nDirection As OTBase2017.enuPatternDirection
    Dim nStrength As OTBase2017.enuPatternPower
    Dim dDate As Date
    Dim nBarsAgo As Integer
End Structure
