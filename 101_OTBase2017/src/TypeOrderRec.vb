Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' Structures default to sequential layout, so field order is marshaled order. The Sig exit group
''' puts its index before its mask, unlike the entry group.
''' </summary>
<Guid("79D36962-54B2-4E1F-B2C3-209FAF59BE51")> Public Structure TypeOrderRec
    Dim lSigEntryRec As Integer  'record in entry
    Dim lSigEntryTBO As Integer     'record in which trade was initiated
    Dim nSigEntryMask As Integer   'execution mask
    Dim lSigEntrySigIndex As Integer  'index where signal was generated
    Dim lSigExitRec As Integer  'record in exit
    Dim lSigExitTBO As Integer     'record in which trade was initiated
    Dim lSigExitSigIndex As Integer  'index where signal was generated
    Dim nSigExitMask As Integer   'execution mask
    Dim lEntryTBO As Integer     'record in which trade was initiated
    Dim lEntrySigIndex As Integer  'index where signal was generated
    Dim nEntryMask As Integer   'execution mask
    Dim lExitTBO As Integer     'record in which trade was initiated
    Dim lExitSigIndex As Integer  'index where signal was generated
    Dim nExitMask As Integer   'execution mask
    Dim nEntryExecution As Integer
    ''' <summary>
    ''' VARIANT_BOOL is 2 bytes, with True stored as -1.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Dim bMechanical As Boolean 'True= Mechanical False=Tradeable.
    <MarshalAs(UnmanagedType.VariantBool)> Dim bLong As Boolean
End Structure
