Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' a set of public structs used by OT
''' </summary>

<Guid("1060B898-FD2D-46fc-B4D1-6D496D384600")> _
Public Structure typePortSimCompareField
    ''' <summary>The field used in the Optimization</summary>
    Public nField As enuPortSimCompareField
    ''' <summary>Optimize in numeric ascending or descending order</summary>
    Public bAscending As Boolean
End Structure

''' <summary>
''' Origin plus size in Single; with positive size the far corner is origin plus size, e.g. origin
''' (10, 20) and size 100 x 50 ends at (110, 70).
''' </summary>
<Guid("94ADB006-B953-4cbb-8B68-6E4826492732")> _
Public Structure tScale
    Public fOriginX As Single
    Public fOriginY As Single
    Public fWidth As Single
    Public fHeight As Single
End Structure

''' <summary>
''' Every text field crosses COM as a BSTR; nSymbolType is the only non-string field.
''' </summary>
<Guid("d9a2bafa-a630-4731-bef8-fe678037540a")> _
Public Structure tSymbol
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
''' A collection of Trend Line properties, and Start, End and Reference values.
''' </summary>
<Guid("36D86168-25B7-40a0-9734-B44E50C6AB79")> _
Public Structure tTrendLine
    ''' <summary>Trendline Slope</summary>
    Public fSlope As Single
    ''' <summary>Trendline Intercept</summary>
    Public fIntercept As Single
    Public nStart As Integer
    Public nBroken As Integer
    Public nStop As Integer
    Public nStopValid As Integer
    Public nValid As Integer
End Structure

''' <summary>
''' anFields(i) pairs with aoValues(i), and nNumFields should equal their shared length; nothing
''' here checks it, and a Short caps it at 32767. In a new structure both arrays are Nothing.
''' bCorrection is a VARIANT_BOOL, so True is -1 to COM.
''' </summary>
<Guid("6D78940F-294B-4752-80F7-A12E9CE4C614")> _
Public Structure t_RTFieldChange
    ''' <summary>The number of elements in arguments nFields() and aoValues()</summary>
    Public nNumFields As Short

    ''' <summary>The array of Field IDs whose values need to be updated</summary>
    Public anFields() As enuField

    ''' <summary>
    ''' An array of new values required to be updated in the associated field positions as places in Symbols() 
    '''   This parameter becomes ByVal to permit safearray to recieve an array of variants (VARIANT[] in C#)
    '''   instead of requiring a severent type of array be passed.
    ''' </summary>
    <MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)> Public aoValues() As Object

    ''' <summary>Is the change a correction to historical data</summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bCorrection As Boolean

End Structure
