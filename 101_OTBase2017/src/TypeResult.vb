' Names an item and carries its Single values; nNumValues is stored apart from the array's own
' length.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
<Guid("FD8DE4F8-E5AF-4248-BD04-175633E6F162")> Public Structure TypeResult
    Public sItem As String
    Public nNumValues As Integer
    Public afValues() As Single
End Structure
