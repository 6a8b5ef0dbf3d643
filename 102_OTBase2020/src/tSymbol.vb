' Carries one symbol's descriptive record: its code, display form, country, exchange, symbol type
' and name, plus its sector, group, subgroup and index classification. Every string field is
' marked to marshal as a COM BSTR, so unmanaged callers receive ordinary BSTR strings when the
' structure crosses interop.
Imports System.Runtime.InteropServices

<Guid("89E61EE2-FF09-46A7-9B09-35C385CAB8E2")> _
Public Structure tSymbol
    <MarshalAs(UnmanagedType.BStr)> _
    Dim sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> _
    Dim sDisplaySymbol As String
    <MarshalAs(UnmanagedType.BStr)> _
    Dim sCountry As String
    <MarshalAs(UnmanagedType.BStr)> _
    Dim sExchange As String
    Dim nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> _
    Dim sName As String
    <MarshalAs(UnmanagedType.BStr)> _
    Dim sSector As String
    <MarshalAs(UnmanagedType.BStr)> _
    Dim sGroup As String
    <MarshalAs(UnmanagedType.BStr)> _
    Dim sSubGroup As String
    <MarshalAs(UnmanagedType.BStr)> _
    Dim sIndex As String
End Structure
