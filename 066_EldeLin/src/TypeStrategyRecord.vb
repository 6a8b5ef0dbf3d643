' Describes one strategy for COM callers: its names and type, capability flags, last-run and
' status text, timeframe and notes.
Imports System.Runtime.InteropServices

<Guid("4FB89F33-C044-4F6A-858C-82D5DB908ED0")> _
   Public Structure TypeStrategyRecord
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    <MarshalAs(UnmanagedType.BStr)> Public sShortName As String
    <MarshalAs(UnmanagedType.BStr)> Public sType As String
    ''' <summary>
    ''' These flags use VariantBool, the 2-byte COM VARIANT_BOOL where true is -1. This differs from
    ''' the 4-byte BOOL used in the other structures here.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanicalExits As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bNonOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bDynOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bUsesOptions As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bRunOnServer As Boolean
    ''' <summary>
    ''' The last run is kept as text, not as a Date.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sLastRun As String
    <MarshalAs(UnmanagedType.BStr)> Public sRunStatus As String
    <MarshalAs(UnmanagedType.BStr)> Public sTimeframe As String
    <MarshalAs(UnmanagedType.BStr)> Public sNotes As String
End Structure
