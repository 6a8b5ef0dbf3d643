Imports System.Runtime.InteropServices

<Guid("6C404733-205F-4E88-B219-80AF3D1E29F0")> _
Public Structure TypeOrderRec
    ' signal impacting order entry
    Public lSigEntryRec As Integer         ' record in which signal is stored
    ''' <summary>
    ''' TBO fields keep a bar's date as an Integer, not a Date.
    ''' </summary>
    Public lSigEntryTBO As Integer         ' date of the bar the order refers to
    Public nSigEntryMask As Integer        ' if >0 signal impacting the order
    Public lSigEntrySigIndex As Integer

    ' signal impacting order exit
    Public lSigExitRec As Integer          ' record in which signal is stored
    Public lSigExitTBO As Integer          ' date of the bar the order refers to
    Public lSigExitSigIndex As Integer     ' offset from start of symbol intra day data.
    Public nSigExitMask As Integer         ' if >0 signal impacting the order

    ' order entry
    Public lEntryTBO As Integer         ' date of the bar the order refers to
    Public lEntrySigIndex As Integer
    ''' <summary>
    ''' Per the inline comments the sign carries the meaning; zero matches neither case.
    ''' </summary>
    Public nEntryMask As Integer        ' if >0 signal impacting the order, <0 bullis

    ' order exit
    Public lExitTBO As Integer          ' date of the bar the order refers to
    Public lExitSigIndex As Integer
    Public nExitMask As Integer         ' if >0 signal impacting the order, <0 bullis

    Public nEntryExecution As Integer

    ''' <summary>
    ''' VariantBool marshals as the 2-byte COM VARIANT_BOOL, where True is -1; TypeAnalyzeSettings
    ''' uses the 4-byte Bool instead.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanical As Boolean     ' true if the order is a mechanical exit out of a trade
    <MarshalAs(UnmanagedType.VariantBool)> Public bLong As Boolean     ' the same info , but much faster

End Structure
