' Declares the structures passed between this program and COM clients. Each one has sequential
' layout and a fixed Guid, so its field order and identity stay stable for unmanaged code. The
' string fields are passed as BSTRs.
Imports OTBase2018.Data


''' <summary>
''' Field order is part of the unmanaged layout, so reordering or inserting fields changes what COM
''' clients read.
''' </summary>
<System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Ansi), _
System.Runtime.InteropServices.Guid("A32AA15A-4A2C-418D-BB6F-D9A9B5991ABE")> _
Public Structure tScale

  ''' <summary>
  ''' With sequential layout these four Singles take 16 bytes, in this order.
  ''' </summary>
  Public fOriginX As Single
  Public fOriginY As Single

  Public fWidth As Single
  Public fHeight As Single

End Structure

<System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Ansi), _
System.Runtime.InteropServices.Guid("5322EDD9-D06A-43DA-8C39-87780BE71B11")> _
Public Structure tSymbol

    ''' <summary>
    ''' BStr marshaling sends each string as a length-prefixed COM string instead of the ANSI
    ''' character pointer that CharSet.Ansi would otherwise select.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
  Public sSymbol As String

  <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
  Public sDisplaySymbol As String

  <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
  Public sCountry As String

  <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
  Public sExchange As String

  ''' <summary>
  ''' The enumeration marshals as its underlying integer value, not as text.
  ''' </summary>
  Public nSymbolType As enuSymbolType

  <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
  Public sName As String

  <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
  Public sSector As String

  <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
  Public sGroup As String

  <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
  Public sSubGroup As String

  <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
  Public sIndex As String

End Structure

<System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Ansi), _
System.Runtime.InteropServices.Guid("30D152E1-3187-48BA-ACD3-715914481BBB")> _
Public Structure tTrendLine

  Public fSlope As Single
  Public fIntercept As Single

 ' monotonously rising trendline from nStart to nBroken
  Public nStart As Integer
  Public nBroken As Integer

  Public nStop As Integer
  Public nStopValid As Integer

  Public nValid As Integer

End Structure

<System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Ansi), _
System.Runtime.InteropServices.Guid("25B5B4EE-5F60-4B95-8B98-0530849097DE")> _
Public Structure t_RTFieldChange

  ''' <summary>
  ''' Being a Short, this count can reach at most 32767.
  ''' </summary>
  Public nNumFields As Short

  Public anFields() As enuField

  ''' <summary>
  ''' Marshaled as a SAFEARRAY of VARIANTs, so each element may hold a different type.
  ''' </summary>
  <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, _
    SafeArraySubType:=System.Runtime.InteropServices.VarEnum.VT_VARIANT)> _
  Public aoValues() As Object

  ''' <summary>
  ''' VariantBool passes a 16-bit VARIANT_BOOL in which True is -1 and False is 0, as COM automation
  ''' clients expect.
  ''' </summary>
  <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VariantBool)> _
  Public bCorrection As Boolean

End Structure

<System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Ansi), _
System.Runtime.InteropServices.Guid("48A86264-FACA-4461-9B79-305889B3E069")> _
    Public Structure typePortSimCompareField

        Public nField As enuPortSimCompareField
        ''' <summary>
        ''' Without MarshalAs this takes the default Boolean marshaling inside a structure, a 4-byte
        ''' value, unlike the 2-byte bCorrection above.
        ''' </summary>
        Public bAscending As Boolean

    End Structure
