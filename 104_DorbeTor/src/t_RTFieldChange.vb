''' <summary>
''' Pairs an array of field identifiers with an array of values marshaled as a VARIANT SAFEARRAY,
''' plus a Short count and a correction flag sent as a VARIANT_BOOL.
''' </summary>
<System.Runtime.InteropServices.Guid("5CAF442D-C22A-4D0C-BD5C-9C9D28A51E18"), _
 System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
Public Structure t_RTFieldChange
    Public nNumFields As Short
    Public anFields() As enuField
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType:=System.Runtime.InteropServices.VarEnum.VT_VARIANT)> _
    Public aoValues() As Object
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VariantBool)> _
    Public bCorrection As Boolean
End Structure
