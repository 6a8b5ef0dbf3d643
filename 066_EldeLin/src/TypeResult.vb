' Named item with a value count and an array of Single values.
Imports System.Runtime.InteropServices

<Guid("EE6F0442-A26E-432A-BD75-7A3E26B44C13")> _
    Public Structure TypeResult
    Public sItem As String
    Public nNumValues As Integer
    Public afValues() As Single
End Structure
