' Pairs an IOTDP value with a date in one COM-visible structure.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
<Guid("8741B03B-3B18-4332-BBB0-8EE3D94D191A")> Public Structure TypeCCSymbol
    Dim dp As OTBase2017.IOTDP
    Dim fnDate As Date
End Structure
