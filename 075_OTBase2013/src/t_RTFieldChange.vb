' Field change record pairing field identifiers with values; the values array marshals as a
' SAFEARRAY of VARIANTs and the flag as a VARIANT_BOOL.
Option Explicit On

<System.Runtime.InteropServices.StructLayoutAttribute(System.Runtime.InteropServices.LayoutKind.Sequential)> _
<System.Runtime.InteropServices.Guid("5D21F0D5-1B06-4AA5-93CB-BB7A5D2CD6DF")> _
Public Structure t_RTFieldChange
        Public nNumFields As Short
        ''' <summary>
        ''' No MarshalAs attribute, so this array uses default array marshaling.
        ''' </summary>
        Public anFields() As enuField
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType:=System.Runtime.InteropServices.VarEnum.VT_VARIANT)> _
        Public aoValues() As Object
    <System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.VariantBool)> _
        Public bCorrection As Boolean
End Structure
