''' <summary>
''' Value types laid out for COM interop, each tagged with a fixed GUID. Attributes on the fields
''' fix their unmanaged form: strings marshal as BSTR, aoValues as a SAFEARRAY of VARIANT and
''' bCorrection as VARIANT_BOOL. Unattributed numeric fields keep the default layout.
''' </summary>
<Runtime.InteropServices.Guid("B8EF95AE-53ED-406A-8142-A8B4C361D2F1")> Public Structure tScale
    Dim fOriginX As Single
    Dim fOriginY As Single
    Dim fWidth As Single
    Dim fHeight As Single
End Structure
<Runtime.InteropServices.Guid("ECC2802C-65BF-41B1-9AC4-70DC25565F88")> Public Structure t_RTFieldChange
    Dim nNumFields As Short
    ''' <summary>
    ''' In a new value both arrays are Nothing until allocated, and nNumFields is a separate Short
    ''' that the structure itself does not tie to their lengths.
    ''' </summary>
    Dim anFields() As enuField
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType:=Runtime.InteropServices.VarEnum.VT_VARIANT)> Dim aoValues() As Object
    ''' <summary>
    ''' VARIANT_BOOL stores True as -1 and False as 0.
    ''' </summary>
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bCorrection As Boolean
End Structure
<Runtime.InteropServices.Guid("E80FB11C-840B-4904-930F-F97288F11AD4")> Public Structure tSymbol
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> Dim sSymbol As String
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> Dim sCountry As String
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> Dim sExchange As String
    ''' <summary>
    ''' Defaults to 0 in a new value, which is no enuSymbolType member; the named invalid value is
    ''' -1.
    ''' </summary>
    Dim nSymbolType As enuSymbolType
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> Dim sName As String
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> Dim sSector As String
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> Dim sGroup As String
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> Dim sSubGroup As String
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> Dim sIndex As String
End Structure
<Runtime.InteropServices.Guid("A835BFC1-7F8E-4745-87D1-0ED4D2DB8054")> Public Structure tTrendLine
    Dim fSlope As Single
    Dim fIntercept As Single
    Dim nStart As Integer
    Dim nBroken As Integer
    Dim nStop As Integer
    Dim nStopValid As Integer
    Dim nValid As Integer
End Structure
