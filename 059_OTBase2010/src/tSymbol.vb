' Describes one symbol by its name, listing, classification and type. Every string field is
' marshaled as a COM BSTR, so the structure can cross COM interop; nSymbolType is the only field
' that is not a string.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Runtime.InteropServices.Guid("CB17BB77-99EC-4CF2-B68B-D74349C97F2A")> _
Public Structure tSymbol
	<MarshalAs(UnmanagedType.BStr)> Public sSymbol As String
	<MarshalAs(UnmanagedType.BStr)> Public sCountry As String
	<MarshalAs(UnmanagedType.BStr)> Public sExchange As String
	Public nSymbolType As enuSymbolType
	<MarshalAs(UnmanagedType.BStr)> Public sName As String
	<MarshalAs(UnmanagedType.BStr)> Public sSector As String
	<MarshalAs(UnmanagedType.BStr)> Public sGroup As String
	<MarshalAs(UnmanagedType.BStr)> Public sSubGroup As String
	<MarshalAs(UnmanagedType.BStr)> Public sIndex As String

End Structure
