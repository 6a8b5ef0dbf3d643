' One symbol row for sorting. Symbol, country, exchange and type identify it, nRecord locates it,
' and Single, Integer and String fields carry its data.
Imports System.Runtime.InteropServices

<Guid("C4B08104-0D47-445A-98AA-FCD14FA02D2C")> _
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
