' Symbol description record whose string fields marshal as COM BSTRs and whose sequential layout
' keeps field order in unmanaged memory; nSymbolType is the only non-string field.
Option Explicit On

<System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential)> _
<System.Runtime.InteropServices.Guid("D7A865EF-BB5D-410C-AF50-5E098BB7A453")> _
Public Structure tSymbol

    ''' <summary>
    ''' Each MarshalAs BStr attribute applies only to the field declared right after it, so a new
    ''' string field needs its own attribute.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> _
        Public sSymbol As String
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> _
        Public sCountry As String
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> _
        Public sExchange As String
        ''' <summary>
        ''' No attribute here, so this enum marshals as its underlying integer type.
        ''' </summary>
        Public nSymbolType As enuSymbolType
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> _
        Public sName As String
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> _
        Public sSector As String
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> _
        Public sGroup As String
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> _
        Public sSubGroup As String
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)> _
        Public sIndex As String

End Structure
