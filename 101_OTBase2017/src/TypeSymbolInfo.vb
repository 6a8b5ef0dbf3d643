' Describes a symbol: its country, exchange and type, its name, index, sector, group and subgroup,
' its data date range, and one set of open, high, low, close, volume and previous-close values.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("7395618B-10EE-4839-A8ED-DA3856994636")> Public Structure TypeSymbolInfo
    'Dim - only technical reason for now is to provide it for order pool updates
    <MarshalAs(UnmanagedType.BStr)> Dim sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Dim sExchange As String
    Dim nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Dim sName As String
    <MarshalAs(UnmanagedType.BStr)> Dim sIndex As String
    <MarshalAs(UnmanagedType.BStr)> Dim sSector As String
    <MarshalAs(UnmanagedType.BStr)> Dim sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Dim sSubGroup As String
    Dim dStartDate As Date
    Dim dEndDate As Date
    ''' <summary>
    ''' Prices and volume are Single, so large volumes keep only about seven significant digits.
    ''' </summary>
    Dim fOpen As Single
    Dim fhigh As Single
    Dim fLow As Single
    Dim fClose As Single
    Dim fVOlume As Single
    Dim fPrevClose As Single
End Structure
