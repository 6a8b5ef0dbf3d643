' Carries one symbol's descriptive strings, its date range and one set of bar prices in a single
' value type that can be marshaled to unmanaged code. Every string field is marshaled as a COM
' BSTR, while the dates and Single prices use default marshaling.
Option Strict Off
Option Explicit On


<System.Runtime.InteropServices.Guid("57EF2659-657E-49B8-9A3F-BF33D76B4709")>
Public Structure TypeSymbolInfo

    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)>
    Dim sCountry As String 'country of origin

    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)>
    Dim sExchange As String 'exchange

    Dim nSymbolType As enuSymbolType 'stock = 1, future = 2, cash = 3, index = 4, cfd = 5, ssf = 6

    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)>
    Dim sName As String

    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)>
    Dim sIndex As String

    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)>
    Dim sSector As String

    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)>
    Dim sGroup As String 'Ex: ship, bank, utility, transportation, retail, insurance...

    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)>
    Dim sSubGroup As String

    ''' <summary>
    ''' An unset date holds Date's default, midnight on 1 January of year 1.
    ''' </summary>
    Dim dStartDate As Date
    Dim dEndDate As Date

    ''' <summary>
    ''' Prices and volume are Single, which gives about seven significant digits.
    ''' </summary>
    Dim fOpen As Single
    Dim fhigh As Single
    Dim fLow As Single
    Dim fClose As Single
    Dim fVOlume As Single
    Dim fPrevClose As Single

End Structure
