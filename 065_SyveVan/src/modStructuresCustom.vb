Option Explicit On
Imports System.runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices


Public Module modDelegates

	Public Delegate Function DelegateGetString() As String
	Public Delegate Function DelegateGetBoolean() As Boolean
	Public Delegate Function DelegateGetSingle() As Single

	Public Delegate Sub DelegateThreadSynchSub()
	Public Delegate Sub DelegateThreadSynchSubString(ByVal sValue As String)
	Public Delegate Sub DelegateThreadSynchSubSingle(ByVal fValue As Single)
	Public Delegate Sub DelegateThreadSynchSubInteger(ByVal nValue As Integer)
	Public Delegate Sub DelegateThreadSynchSubBoolean(ByVal bValue As Boolean)
	''' <summary>
	''' Periodicity and compression are passed together, so one call updates both.
	''' </summary>
	Public Delegate Sub DelegateThreadSynchSubPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

End Module

<Guid("521525CE-57B2-4B2F-8990-37997DAF587E")> _
Public Structure tTrendLine
	Public fSlope As Single				' Slope of trendline.
	''' <summary>
	''' The line's value at x is fSlope * x + fIntercept. For example, slope 0.5 and intercept 10
	''' give 12 at x = 4.
	''' </summary>
	Public fIntercept As Single			' Intercept for x = 0 of trendline.
	Public nStart As Integer			' Block start of trendline. (0 based)
	Public nBroken As Integer			' Broken block of trendline. (0 based)
	Public nStop As Integer				' Block end of trendline. (0 based)
	''' <summary>
	''' Unlike the fields above, this one is 1 based.
	''' </summary>
	Public nStopValid As Integer		' Datarow value indicating where the stopped trendline was based. (1 based)
	Public nValid As Integer			' Block to which the trendline is valid (for projection purposes)
	' Make sure if you add a member you also modify CTrendlineData.vb and Assignment, Output Formatting, Equality
End Structure


<Guid("3A6820F7-4721-4C06-B16F-DC9B269163D7")> _
Public Structure tSymbol
	''' <summary>
	''' Strings are marshaled as COM BSTRs.
	''' </summary>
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


<Guid("F70EC8B3-1C24-4643-A161-A15DA492AD1F")> _
Public Structure t_RTFieldChange
	''' <summary>
	''' Dim members of a Structure are Public.
	''' </summary>
	Dim nNumFields As Short
	Dim anFields() As enuField
	''' <summary>
	''' The values are marshaled as a SAFEARRAY of VARIANTs.
	''' </summary>
	<MarshalAs(UnmanagedType.SafeArray, SafeArraySubType:=VarEnum.VT_VARIANT)> Dim aoValues() As Object
	''' <summary>
	''' This field is marshaled as a 2-byte VARIANT_BOOL, where True is -1.
	''' </summary>
	<MarshalAs(UnmanagedType.VariantBool)> Dim bCorrection As Boolean
End Structure


<Guid("F673DE6D-FFCD-481A-8E1A-40F972FC3E8F")> _
Public Structure tScale
	Public fOriginX As Single
	Public fOriginY As Single
	Public fWidth As Single
	Public fHeight As Single
End Structure
