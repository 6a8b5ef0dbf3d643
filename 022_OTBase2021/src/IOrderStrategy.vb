' Holds a long or short flag together with signal and actual dates and integer masks for both
' entry and exit.
Imports System.Runtime.InteropServices
<Guid("089E7ABE-A7C6-4626-A029-38B0A4D6A7F3")>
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
