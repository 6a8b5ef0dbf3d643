' Carries a symbol's identity and record number alongside one Single, one Integer and one String
' data value used in sorting.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("F0679F0A-88DA-432B-8DEE-B633D1242C73")> _
Public Structure TypeSortRecord
    <MarshalAs(UnmanagedType.BStr)> Public sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    Public nSymbolType As enuSymbolType
    Public nRecord As Integer
    Public fDataSingle As Single
    Public nDataInteger As Integer
    <MarshalAs(UnmanagedType.BStr)> Public sDataString As String
End Structure
