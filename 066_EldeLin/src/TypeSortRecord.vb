' Row for sorting symbols. It identifies the symbol by name, country, exchange and type, and
' carries a record number plus one Single, one Integer and one String data slot.
Imports System.Runtime.InteropServices

<Guid("24E0873C-9971-4C1D-832D-3536903329E4")> _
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
