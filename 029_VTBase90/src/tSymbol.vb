' Carries one symbol's descriptive record (code, country, exchange, type, name, sector, group,
' subgroup and index) as a plain structure with no methods. The Guid attribute gives it a fixed
' identity when it is exposed through COM interop, and the MarshalAs attributes fix how each text
' field crosses that boundary.
Option Strict On
Option Explicit On


<System.Runtime.InteropServices.Guid("82337EA6-AF59-47B9-B9C6-9D8FC9D32D1E")> _
Public Structure tSymbol
    ''' <summary>
    ''' Each string field marked BStr is passed to unmanaged code as a COM BSTR, a length-prefixed
    ''' Unicode string.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sSymbol As String
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sCountry As String
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sExchange As String
    ''' <summary>
    ''' The enum field has no MarshalAs attribute, so it crosses interop as its underlying integer
    ''' type.
    ''' </summary>
    Public nSymbolType As enuSymbolType
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sName As String
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sSector As String
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sGroup As String
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sSubGroup As String
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sIndex As String
End Structure
