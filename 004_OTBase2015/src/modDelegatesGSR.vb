' Value structures for passing scale, symbol, trendline, real-time field changes and sort keys,
' with explicit COM marshaling for strings, arrays and flags. The module also declares delegate
' types for parameterless getters and for subs that take one typed argument or a periodicity and
' compression pair.
Imports System.Runtime.InteropServices

<Guid("738EBACC-E691-41AE-A652-04AEF2D7A660")>
Public Structure tScale
    Public fOriginX As Single
    Public fOriginY As Single
    Public fWidth As Single
    Public fHeight As Single
End Structure

<Guid("2A8AA1E6-2087-4261-B091-BD2C6082FCE0")>
Public Structure tSymbol
    ''' <summary>
    ''' Each string is marshaled as a BSTR, so the structure can cross a COM boundary without
    ''' per-call conversion attributes.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sSymbol As String
    <MarshalAs(UnmanagedType.BStr)> Public sDisplaySymbol As String
    <MarshalAs(UnmanagedType.BStr)> Public sCountry As String
    <MarshalAs(UnmanagedType.BStr)> Public sExchange As String
    Public nSymbolType As enuSymbolType
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    <MarshalAs(UnmanagedType.BStr)> Public sSector As String
    <MarshalAs(UnmanagedType.BStr)> Public sGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sSubGroup As String
    <MarshalAs(UnmanagedType.BStr)> Public sIndex As String
End Structure

''' <summary>
''' A line given by slope and intercept, plus integer positions for where it starts, breaks and
''' stops, and validity markers.
''' </summary>
<Guid("1A26710F-EEEA-4603-B386-820CD5D7ADB3")>
Public Structure tTrendLine
    Public fSlope As Single
    Public fIntercept As Single
    Public nStart As Integer
    Public nBroken As Integer
    Public nStop As Integer
    Public nStopValid As Integer
    Public nValid As Integer
End Structure

<Guid("21443EBF-84BC-42FD-99A7-0B02BC233F68")>
Public Structure t_RTFieldChange
    Public nNumFields As Short
    Public anFields() As enuField
    ''' <summary>
    ''' Marshaled as a SAFEARRAY of VARIANT, so each element can hold any field's value type.
    ''' </summary>
    <MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)> Public aoValues() As Object
    ''' <summary>
    ''' VariantBool marshals True as -1 and False as 0 (VARIANT_BOOL).
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bCorrection As Boolean
End Structure

<Guid("0DF3E52C-0F27-4112-9026-FE349BAED11A")>
Public Structure typePortSimCompareField
    Public nField As enuPortSimCompareField
    ''' <summary>
    ''' Has no MarshalAs, so under default structure marshaling it becomes a 4-byte Win32 BOOL,
    ''' unlike the VariantBool field above.
    ''' </summary>
    Public bAscending As Boolean
End Structure

Public Module modDelegates

    Public Delegate Function DelegateGetSingle() As Single
    Public Delegate Function DelegateGetBoolean() As Boolean
    Public Delegate Function DelegateGetString() As String
    Public Delegate Sub DelegateThreadSynchSub()
    Public Delegate Sub DelegateThreadSynchSubInteger(ByVal nValue As Integer)
    Public Delegate Sub DelegateThreadSynchSubString(ByVal sValue As String)
    Public Delegate Sub DelegateThreadSynchSubBoolean(ByVal bValue As Boolean)
    Public Delegate Sub DelegateThreadSynchSubSingle(ByVal fValue As Single)
    ''' <summary>
    ''' Carries a periodicity with a Short compression value.
    ''' </summary>
    Public Delegate Sub DelegateThreadSynchSubPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

End Module
