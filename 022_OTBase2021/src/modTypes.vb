' Declares value structures with sequential layout and fixed GUIDs so they can be passed across
' COM interop. Field order is part of that binary layout, so reordering, inserting or removing
' fields changes what native callers read.
Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Sequential), Guid("AA31B56D-E372-41A3-BC1B-A4E10DB0CA23")> Public Structure tScale

    Dim fOriginX As Single
    Dim fOriginY As Single
    Dim fWidth As Single
    Dim fHeight As Single

End Structure

<StructLayout(LayoutKind.Sequential), Guid("25A67DE0-B5C2-4193-B1D0-86FD56CE8469")> Public Structure tSymbol
    ''' <summary>
    ''' Each string here is marshaled as a COM BSTR rather than a native char pointer.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)>
    Dim sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Dim sDisplaySymbol As String
    <MarshalAs(UnmanagedType.BStr)> Dim sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Dim sExchange As String
    Dim nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Dim sName As String
    <MarshalAs(UnmanagedType.BStr)> Dim sSector As String
    <MarshalAs(UnmanagedType.BStr)> Dim sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Dim sSubGroup As String
    <MarshalAs(UnmanagedType.BStr)> Dim sIndex As String
End Structure

<StructLayout(LayoutKind.Sequential), Guid("17E5F189-B2CE-4A80-9740-9AC613500D37")> Public Structure tTrendLine

    Dim fSlope As Single
    Dim fIntercept As Single
    Dim nStart As Integer
    Dim nBroken As Integer
    Dim nStop As Integer
    Dim nStopValid As Integer
    Dim nValid As Integer

End Structure

<StructLayout(LayoutKind.Sequential), Guid("47A2AD00-E1AC-4E0E-9A64-5FD74EB6005B")> Public Structure t_RTFieldChange

    Dim nNumFields As Short
    Dim anFields() As enuField
    ''' <summary>
    ''' Marshaled as a SAFEARRAY whose elements are VARIANTs, so each value can carry its own type.
    ''' </summary>
    <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)> Dim aoValues() As Object
    ''' <summary>
    ''' Sent as a 16-bit VARIANT_BOOL, where true is -1.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Dim bCorrection As Boolean

End Structure

<StructLayout(LayoutKind.Sequential), Guid("4471DBDF-8993-4C70-ABF0-EF894ECCFFED")> Public Structure typePortSimCompareField

    Dim nField As enuPortSimCompareField
    ''' <summary>
    ''' Without MarshalAs, this uses default struct Boolean marshaling, a 4-byte Win32 BOOL.
    ''' </summary>
    Dim bAscending As Boolean

End Structure
