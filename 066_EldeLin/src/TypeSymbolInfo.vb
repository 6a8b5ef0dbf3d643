' Full description of one symbol. It holds country, exchange, type, name, index, and three sector,
' group and subgroup sets: plain, M-prefixed and Z-prefixed. It also has a start and end date and
' the open, high, low, close, volume and previous close.
Imports System.Runtime.InteropServices

<Guid("321418C0-2EF8-4B49-95FF-1B4C5EC43CB4")> _
Public Structure TypeSymbolInfo
    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    Public nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    <MarshalAs(UnmanagedType.BStr)> Public sIndex As String
    <MarshalAs(UnmanagedType.BStr)> Public sSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sSubGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sMSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sMGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sMSubGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sZSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sZGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sZSubGroup As String
    Public dStartDate As Date
    Public dEndDate As Date
    Public fOpen As Single
    Public fhigh As Single
    Public fLow As Single
    Public fClose As Single
    ''' <summary>
    ''' Volume is a Single, so counts past about seven significant digits are rounded.
    ''' </summary>
    Public fVOlume As Single
    Public fPrevClose As Single
End Structure
