' Declares interop-visible structures, each with a fixed Guid, that carry a sort field and
' direction, a batch of real-time field changes, a symbol's descriptive strings, a scale rectangle
' and trend-line values. MarshalAs attributes choose how members cross to unmanaged code: strings
' as BSTR, the value array as a SAFEARRAY of VARIANT, and the flag as VARIANT_BOOL.
Option Strict On
Option Explicit On

<System.Runtime.InteropServices.Guid("0EDA9D13-93FA-4C13-B3F1-DB9C3FE557F2")> _
Public Structure typePortSimCompareField
	''' <summary>
	''' Dim inside a Structure declares a Public field, so these members are as accessible as the
	''' explicitly Public ones in tSymbol.
	''' </summary>
	Dim nField As EldeLin.enuPortSimCompareField
	Dim bAscending As Boolean
End Structure

<System.Runtime.InteropServices.Guid("0428F080-E1B9-4B35-A1D5-D0743AFC9482")> _
Public Structure t_RTFieldChange
	''' <summary>
	''' The count is stored apart from the two arrays, so nothing in this structure keeps it equal
	''' to their lengths; it has to be set on its own.
	''' </summary>
	Dim nNumFields As Short
	Dim anFields() As EldeLin.enuField
	<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType:=System.Runtime.InteropServices.VarEnum.VT_VARIANT)> Dim aoValues() As Object
	''' <summary>
	''' As a VARIANT_BOOL, True crosses as -1 (all bits set) and False as 0.
	''' </summary>
	<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VariantBool)> Dim bCorrection As Boolean
End Structure


<System.Runtime.InteropServices.Guid("68F6F6B1-D109-4CE2-B064-5281F5DC6150")> _
  Public Structure tSymbol
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sSymbol As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sDisplaySymbol As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sCountry As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sExchange As String
    ''' <summary>
    ''' This enum field has no MarshalAs attribute, so it is marshalled as its underlying integer
    ''' type.
    ''' </summary>
    Public nSymbolType As EldeLin.enuSymbolType
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sName As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sSector As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sGroup As String
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sSubGroup As String
  <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sIndex As String
End Structure

<System.Runtime.InteropServices.Guid("D515D336-45DD-4C6A-B90C-24C2A9EFAFF1")> _
Public Structure tScale
  Dim fOriginX As Single
  Dim fOriginY As Single
  Dim fWidth As Single
  Dim fHeight As Single
End Structure


<System.Runtime.InteropServices.Guid("0BF60FF7-2F8A-4B6F-9C50-4D073E488EFB")> _
Public Structure tTrendLine
  Dim fSlope As Single
  Dim fIntercept As Single
  Dim nStart As Integer
  Dim nBroken As Integer
  Dim nStop As Integer
  Dim nStopValid As Integer
  Dim nValid As Integer
End Structure
