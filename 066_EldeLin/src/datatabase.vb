' Enums for delete modes, numbered 0 to 2, and a two-way direction where down is 0 and up is 1.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

<Guid("81C88A41-7CB0-41EA-AA63-F87388884F9C")> Public Enum enuDeleteData
    enuDeleteNRecords
    enuDeletePastDate
    enuDeleteAll
End Enum

<Guid("72992815-81E9-4ECB-8127-E408DE016186")> Public Enum enuDirection
    enuDirectionDown
    enuDirectionUp
End Enum
