' Declares two COM-interop structures, one for a trade order record and one for symbol details
' with price data. Explicit marshalling attributes fix how the Boolean and String fields are laid
' out for unmanaged callers. A change to field order or to these attributes changes the layout
' that COM consumers read.
Imports System.Runtime.InteropServices

#Region "Common Type Definition"

<Guid("47A58DFF-011F-4FD6-8AE9-716371B071DB")> _
Public Structure TypeOrderRec
    Dim lSigEntryRec As Integer
    Dim lSigEntryTBO As Integer
    Dim nSigEntryMask As Integer
    Dim lSigEntrySigIndex As Integer
    Dim lSigExitRec As Integer
    Dim lSigExitTBO As Integer
    Dim lSigExitSigIndex As Integer
    Dim nSigExitMask As Integer
    Dim lEntryTBO As Integer
    Dim lEntrySigIndex As Integer
    Dim nEntryMask As Integer
    Dim lExitTBO As Integer
    Dim lExitSigIndex As Integer
    Dim nExitMask As Integer
    Dim nEntryExecution As Integer
    ''' <summary>
    ''' VariantBool marshals as a 16-bit VARIANT_BOOL where True is -1. Without it, a Boolean in a
    ''' structure marshals as a 4-byte Win32 BOOL, which would shift every later field.
    ''' </summary>
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> _
    Dim bMechanical As Boolean     ' true if we buy/sell on same bar as the signal
    <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VariantBool)> _
    Dim bLong As Boolean             ' true if available action is buy, false if sell
End Structure

<Guid("26DEC544-0C63-4347-B31A-5B9C5318688F")> _
Public Structure TypeSymbolInfo
   ''' <summary>
   ''' Each BStr field crosses to unmanaged code as a COM BSTR rather than a character pointer.
   ''' </summary>
   <MarshalAs(UnmanagedType.BStr)> Dim sCountry As String
   <MarshalAs(UnmanagedType.BStr)> Dim sExchange As String
   Dim nSymbolType As enuSymbolType
   <MarshalAs(UnmanagedType.BStr)> Dim sName As String
   <MarshalAs(UnmanagedType.BStr)> Dim sIndex As String
   <MarshalAs(UnmanagedType.BStr)> Dim sSector As String
   <MarshalAs(UnmanagedType.BStr)> Dim sGroup As String
   <MarshalAs(UnmanagedType.BStr)> Dim sSubGroup As String
   <MarshalAs(UnmanagedType.BStr)> Dim sMSector As String
   <MarshalAs(UnmanagedType.BStr)> Dim sMGroup As String
   <MarshalAs(UnmanagedType.BStr)> Dim sMSubGroup As String
   <MarshalAs(UnmanagedType.BStr)> Dim sZSector As String
   <MarshalAs(UnmanagedType.BStr)> Dim sZGroup As String
   <MarshalAs(UnmanagedType.BStr)> Dim sZSubGroup As String
   ''' <summary>
   ''' Dates and the Single price fields use default marshalling, so only the string fields carry
   ''' attributes.
   ''' </summary>
   Dim dStartDate As Date
   Dim dEndDate As Date
   Dim fOpen As Single
   Dim fhigh As Single
   Dim fLow As Single
   Dim fClose As Single
   Dim fVOlume As Single
   Dim fPrevClose As Single
End Structure

#End Region
