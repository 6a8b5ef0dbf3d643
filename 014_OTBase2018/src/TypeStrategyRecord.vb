' Describes one strategy: its names and type, and flags for mechanical exits, optimization,
' options use and server runs. It also holds text for the last run, status, timeframe and notes.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("96B8D71C-334B-446E-90B6-E8553C1DE8B1")> _
Public Structure TypeStrategyRecord
    <MarshalAs(UnmanagedType.BStr)> Public sName As String
    <MarshalAs(UnmanagedType.BStr)> Public sShortName As String
    <MarshalAs(UnmanagedType.BStr)> Public sType As String
    ''' <summary>
    ''' VariantBool makes each flag a 2-byte VARIANT_BOOL across interop, with True stored as -1.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanicalExits As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bNonOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bDynOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bUsesOptions As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bRunOnServer As Boolean
    <MarshalAs(UnmanagedType.BStr)> Public sLastRun As String
    <MarshalAs(UnmanagedType.BStr)> Public sRunStatus As String
    <MarshalAs(UnmanagedType.BStr)> Public sTimeframe As String
    <MarshalAs(UnmanagedType.BStr)> Public sNotes As String
End Structure
