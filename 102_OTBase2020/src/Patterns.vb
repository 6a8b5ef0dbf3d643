' Declares two pattern records. One describes a detected pattern with its names, direction,
' strength, date and bar offset. The other links a system name to a start record and a strength.
' Each string is marshaled as a BSTR.
Imports System.Runtime.InteropServices

#Region "TypePatternInfo"
<Guid("462BC374-9D42-4FE4-95B5-1171D42C4849")> Public Structure TypePatternInfo
    <MarshalAs(UnmanagedType.BStr)> Dim sPattern As String
    <MarshalAs(UnmanagedType.BStr)> Dim sShortName As String
    <MarshalAs(UnmanagedType.BStr)> Dim sDescription As String
    Dim nDirection As enuPatternDirection
    Dim nStrength As enuPatternPower
    Dim dDate As Date
    Dim nBarsAgo As Integer
End Structure
#End Region

#Region "TypePatternSystemInfo"
<Guid("A8403BD7-DED0-45D5-BE10-A84E06FAD7A8")> Public Structure TypePatternSystemInfo
    <MarshalAs(UnmanagedType.BStr)> Dim sSystem As String
    Dim nStartRec As Integer
    Dim nStrength As enuPatternPower
End Structure
#End Region
