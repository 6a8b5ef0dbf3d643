' Pairs a field to compare on with a flag for ascending order.
Option Explicit On
Imports System.Runtime.InteropServices

<Guid("693BDC27-E9EC-4168-A95D-41209B051763")> _
Public Structure typePortSimCompareField
    Dim nField As enuPortSimCompareField
    Dim bAscending As Boolean
End Structure
