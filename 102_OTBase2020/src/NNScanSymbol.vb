' Declares three value records used in symbol scanning. The first pairs an IOTDP reference with a
' date. The second is a sortable record with symbol identity and one Single, one Integer and one
' String data slot. The third describes a symbol with classification strings, a date span and one
' price bar. Each string marked BStr is marshaled as a COM BSTR.
Option Explicit On

Imports System.Runtime.InteropServices

#Region "TypeCCSymbol"
<Guid("1FF1F90E-9BD9-402F-87EA-60D28A90195A")> Public Structure TypeCCSymbol
    ''' <summary>
    ''' This is a reference field, so copies of the structure point at the same IOTDP object.
    ''' </summary>
    Public dp As IOTDP
    Public fnDate As Date
End Structure
#End Region

#Region "TypeSortRecord"
<Guid("FBAC6781-E2B9-4558-B0E4-ECB39D91A88B")> Public Structure TypeSortRecord
    <MarshalAs(UnmanagedType.BStr)> Public sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    Public nSymbolType As enuSymbolType
    ''' <summary>
    ''' nRecord and the three typed data slots sit beside the identity fields, so one record carries
    ''' a symbol and its values together.
    ''' </summary>
    Public nRecord As Integer
    Public fDataSingle As Single
    Public nDataInteger As Integer
    <MarshalAs(UnmanagedType.BStr)> Public sDataString As String
End Structure
#End Region

#Region "TypeSymbolInfo"
<Guid("654F1CF2-F06C-434F-A31E-BCF3F49BEB4F")> Public Structure TypeSymbolInfo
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
    ''' <summary>
    ''' Visual Basic identifiers are case-insensitive, so callers can write fhigh and fVOlume with
    ''' any casing.
    ''' </summary>
    Public fhigh As Single
    Public fLow As Single
    Public fClose As Single
    Public fVOlume As Single
    Public fPrevClose As Single
End Structure
#End Region
