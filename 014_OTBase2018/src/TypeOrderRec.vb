' Records the signal and actual entry and exit of one order as record, TBO, signal index and mask
' numbers. It also holds execution, mechanical and direction flags.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("E114ED83-8903-4DD5-B503-03C22501FE93")> _
Public Structure TypeOrderRec
    Public lSigEntryRec As Integer
    Public lSigEntryTBO As Integer
    Public nSigEntryMask As Integer
    Public lSigEntrySigIndex As Integer
    Public lSigExitRec As Integer
    Public lSigExitTBO As Integer
    Public lSigExitSigIndex As Integer
    Public nSigExitMask As Integer
    Public lEntryTBO As Integer
    Public lEntrySigIndex As Integer
    Public nEntryMask As Integer
    Public lExitTBO As Integer
    Public lExitSigIndex As Integer
    Public nExitMask As Integer
    Public nEntryExecution As Integer
    ''' <summary>
    ''' VariantBool marshals these as 2-byte VARIANT_BOOL values, where True is -1.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Public bMechanical As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Public bLong As Boolean
End Structure
