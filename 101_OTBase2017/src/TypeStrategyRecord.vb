' Describes one strategy: its names, type, last run, run status and timeframe as BSTR strings,
' plus five flags.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("A545126B-63A8-44E3-8D0C-98FF579A1BE7")> Public Structure TypeStrategyRecord
    <MarshalAs(UnmanagedType.BStr)> Dim sName As String
    <MarshalAs(UnmanagedType.BStr)> Dim sShortName As String
    <MarshalAs(UnmanagedType.BStr)> Dim sType As String
    ''' <summary>
    ''' VariantBool marshals as a 2-byte VARIANT_BOOL in which True is -1, not as the 4-byte BOOL
    ''' used in the other structures here.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Dim bMechanicalExits As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Dim bNonOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Dim bDynOptimized As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Dim bUsesOptions As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Dim bRunOnServer As Boolean
    <MarshalAs(UnmanagedType.BStr)> Dim sLastRun As String
    <MarshalAs(UnmanagedType.BStr)> Dim sRunStatus As String
    <MarshalAs(UnmanagedType.BStr)> Dim sTimeframe As String
End Structure
