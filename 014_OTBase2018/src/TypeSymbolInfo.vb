' Gathers a symbol's reference details: country, exchange, type, name, index, sector, group and
' subgroup. It also holds the symbol's data date range and one bar's open, high, low, close,
' volume and previous close.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("EBC36FD8-4A4B-444D-B933-6D4503376CDD")> _
Public Structure TypeSymbolInfo
    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    Public nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    <MarshalAs(UnmanagedType.BStr)> Public sIndex As String
    <MarshalAs(UnmanagedType.BStr)> Public sSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sSubGroup As String
    Public dStartDate As Date
    Public dEndDate As Date
    Public fOpen As Single
    Public fhigh As Single
    Public fLow As Single
    Public fClose As Single
    Public fVOlume As Single
    Public fPrevClose As Single
End Structure
