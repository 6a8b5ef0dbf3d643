Imports System.Runtime.InteropServices

<Guid("46B6D43A-165D-48B6-A4C4-7D4E23888BF3")> _
Public Structure TypeStrategyRecord
    <MarshalAs(UnmanagedType.BStr)> Public sName As String           ' name of the strategy
    <MarshalAs(UnmanagedType.BStr)> Public sShortName As String           ' short name of the strategy
    <MarshalAs(UnmanagedType.BStr)> Public sType As String            ' type of strategy (Long/Short Stoc, futures, etc.)
    ''' <summary>
    ''' These flags marshal as 2-byte VARIANT_BOOL, matching TypeOrderRec rather than the 4-byte
    ''' Bool of TypeAnalyzeSettings.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanicalExits As Boolean  ' tells if the trade includes mechanical exit (stops, or reversal on opposite entry)
    <MarshalAs(UnmanagedType.VariantBool)> Public bNonOptimized As Boolean    ' true if the strategy does not include signals of its own
    <MarshalAs(UnmanagedType.VariantBool)> Public bDynOptimized As Boolean    ' true if the strategy automatically optimizes its parameters
    <MarshalAs(UnmanagedType.VariantBool)> Public bUsesOptions As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bRunOnServer As Boolean
    ''' <summary>
    ''' Held as text rather than a Date, so sorting or comparing on it works character by character.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Public sLastRun As String
    <MarshalAs(UnmanagedType.BStr)> Public sRunStatus As String
    <MarshalAs(UnmanagedType.BStr)> Public sTimeframe As String
    <MarshalAs(UnmanagedType.BStr)> Public sNotes As String
End Structure
