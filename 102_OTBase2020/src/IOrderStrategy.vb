' Declares COM-visible signal and actual entry and exit dates, each paired with an Integer mask,
' plus a long flag.
Imports System.Runtime.InteropServices

<Guid("CF869FBD-7B60-4630-A445-CCA0BED2A293")>
Public Interface IOrderStrategy

    Property IsLong() As Boolean

    Property SigEntryDate() As Date
    Property SigEntryMask() As Integer

    Property EntryDate() As Date
    Property EntryMask() As Integer

    Property SigExitDate() As Date
    Property SigExitMask() As Integer

    Property ExitDate() As Date
    Property ExitMask() As Integer
End Interface
