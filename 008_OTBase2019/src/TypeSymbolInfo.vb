' Holds descriptive data for one symbol: country, exchange, type and name, then original, modified
' and Z-prefixed sets of sector, group and subgroup. It also holds the data date range and the
' latest daily open, high, low, close, volume and prior close.
Imports System.Runtime.InteropServices

<Runtime.InteropServices.Guid("DEFAF218-E972-44FE-A3DF-D0EC7C9B4F32")> _
Public Structure TypeSymbolInfo

    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    Public nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Public sName As String


    ' Original classification
    <MarshalAs(UnmanagedType.BStr)> Public sIndex As String
    <MarshalAs(UnmanagedType.BStr)> Public sSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sSubGroup As String

    ' Modified classification
    <MarshalAs(UnmanagedType.BStr)> Public sMSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sMGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sMSubGroup As String

    ' Zacks classification
    <MarshalAs(UnmanagedType.BStr)> Public sZSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sZGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sZSubGroup As String

    ' Dates
    Public dStartDate As Date
    Public dEndDate As Date

    ' most recent daily data
    Public fOpen As Single
    Public fhigh As Single
    Public fLow As Single
    Public fClose As Single
    ''' <summary>
    ''' Volume is a Single, so large values are rounded. For example, 123,456,789 is stored as
    ''' 123,456,792, because Singles in that range are spaced 8 apart.
    ''' </summary>
    Public fVOlume As Single
    Public fPrevClose As Single

End Structure
