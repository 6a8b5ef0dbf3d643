' Identifies a symbol by code, country, exchange and type plus a record number, and carries one
' data slot each for Single, Integer and String data.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("7EB01E58-56FB-49A0-83F2-BF1831296B98")> Public Structure TypeSortRecord
    <MarshalAs(UnmanagedType.BStr)> Dim sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Dim sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Dim sExchange As String
    Dim nSymbolType As enuSymbolType
    Dim nRecord As Integer
    Dim fDataSingle As Single
    Dim nDataInteger As Integer
    <MarshalAs(UnmanagedType.BStr)> Dim sDataString As String
End Structure
