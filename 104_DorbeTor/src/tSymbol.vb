''' <summary>
''' Describes one market symbol as a set of strings plus a symbol-type enum, laid out sequentially,
''' with every string field marshaled as a COM BSTR.
''' </summary>
<System.Runtime.InteropServices.Guid("F8221293-ED2A-427B-A77C-0BE76DB7F2CE"), _
 System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
Public Structure tSymbol

    ''' <summary>
    ''' Each string field carries this attribute, and removing it would change how that string is
    ''' marshaled to unmanaged code.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sSymbol As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sDisplaySymbol As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sCountry As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sExchange As String
    ''' <summary>
    ''' This enum field has no marshaling attribute and crosses as its underlying integer type.
    ''' </summary>
    Dim nSymbolType As enuSymbolType
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sName As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sSector As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sGroup As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sSubGroup As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
    Dim sIndex As String

End Structure
