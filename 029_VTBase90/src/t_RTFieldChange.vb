' Describes one real-time field change: a count, parallel arrays of fields and values, and a
' correction flag shaped for COM interop.
Option Strict On

<System.Runtime.InteropServices.Guid("138F184F-9DF7-4AC5-85E4-C324BB4D0547")> _
Public Structure t_RTFieldChange
    Public nNumFields As Int16
    Public anFields() As enuField
    ''' <summary>
    ''' Values marshal as a SAFEARRAY of VARIANT; nothing here keeps nNumFields equal to either
    ''' array length.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType:=System.Runtime.InteropServices.VarEnum.VT_VARIANT)> _
    Public aoValues() As Object
    ''' <summary>
    ''' Marshals as VARIANT_BOOL, where True is -1 and False is 0.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VariantBool)> _
    Public bCorrection As Boolean
End Structure
