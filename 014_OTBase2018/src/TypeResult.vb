' Pairs an item name with a value count and a Single array.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("B4CBC549-3F3D-415B-BA0C-A1D7629349B7")> _
Public Structure TypeResult
    Public sItem As String
    Public nNumValues As Integer
    Public afValues() As Single
End Structure
