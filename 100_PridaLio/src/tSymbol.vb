' Symbol description for COM interop: identifier, country, exchange, type, name and classification
' strings.
Imports System.Runtime.InteropServices

<Guid("4DDE665F-420E-43A5-83CB-9481581BAFFC"), StructLayout(LayoutKind.Sequential)> Public Structure tSymbol
    ''' <summary>
    ''' Each string field is marshaled as a BSTR, and sequential layout keeps the declared field
    ''' order.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    ''' <summary>
    ''' A new instance leaves this at 0, which matches no enuSymbolType member.
    ''' </summary>
    Public nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    <MarshalAs(UnmanagedType.BStr)> Public sSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sSubGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sIndex As String 'added 1/5/07
End Structure
