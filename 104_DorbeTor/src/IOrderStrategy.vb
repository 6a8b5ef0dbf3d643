' Declares a strategy's long or short direction and, for each of signal entry, entry, signal exit
' and exit, a date paired with an Integer mask.
Imports System
Imports System.Runtime.InteropServices

<Guid("3787EBD5-487B-4B9B-A8C3-8A65B2A4F186")>
Public Interface IOrderStrategy
#Region " Properties "
    Property IsLong() As Boolean
    '   Signal Entry Information
    Property SigEntryDate() As Date
    Property SigEntryMask() As Integer
    '   Entry Information
    Property EntryDate() As Date
    Property EntryMask() As Integer
    '   Signal Exit Information
    Property SigExitDate() As Date
    Property SigExitMask() As Integer
    '   Exit Information
    Property ExitDate() As Date
    Property ExitMask() As Integer
#End Region
End Interface
