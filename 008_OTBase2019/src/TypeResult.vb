' Names an item and holds Single values with an explicit count.
Imports System.Runtime.InteropServices

<Guid("16B3DBF0-4244-4481-AC2C-CDE4738C467A")> _
Public Structure TypeResult
    Public sItem As String
    Public nNumValues As Integer
    Public afValues() As Single
End Structure
