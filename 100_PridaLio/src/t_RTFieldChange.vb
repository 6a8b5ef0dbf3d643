Imports System.Runtime.InteropServices

''' <summary>
''' Real-time field change: a Short count, an array of enuField ids and the matching values.
''' </summary>
<Guid("BC5A3E94-99E7-4C1C-AAD7-92EF015ABB63")> Public Structure t_RTFieldChange
    Public nNumFields As Short
    Public anFields() As enuField
    ''' <summary>
    ''' The values travel to COM as a SAFEARRAY of VARIANT elements.
    ''' </summary>
    <MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)> Public aoValues() As Object
    ''' <summary>
    ''' The flag is marshaled as VARIANT_BOOL, where True is -1.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bCorrection As Boolean
End Structure
