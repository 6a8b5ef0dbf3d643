' Describes a symbol by name, country and exchange, with two scan times and a halted flag. Fields
' are marshaled for COM as BSTR strings, 8-byte doubles and BOOL.
Imports System.Runtime.InteropServices

<Guid("D1B28E40-E1E3-48BF-8A3A-D88F258EECB5")> _
Public Structure TypeCysaTroSymbol
    <MarshalAs(UnmanagedType.BStr)> Public Symbol As String
    <MarshalAs(UnmanagedType.BStr)> Public Name As String
    <MarshalAs(UnmanagedType.BStr)> Public Country As String
    <MarshalAs(UnmanagedType.BStr)> Public Exchange As String
    <MarshalAs(UnmanagedType.R8)> Public InScanAt As Double
    <MarshalAs(UnmanagedType.R8)> Public OutOfScanAt As Double
    <MarshalAs(UnmanagedType.Bool)> Public TradingHalted As Boolean

End Structure
