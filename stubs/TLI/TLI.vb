' Stand-in for TLI, the COM type-library reader. No type library can be read here (no COM, no
' registry of type libraries), so the lookups raise the error TLI raises for a library it cannot
' load; the info classes carry the members callers read.
Imports System.Runtime.InteropServices

Public Class TLIApplication
    ''' <summary>TYPE_E_CANTLOADLIBRARY, what TLI raises for a file or registration it cannot load.</summary>
    Private Const TYPE_E_CANTLOADLIBRARY As Integer = &H80029C4A

    Public Function TypeLibInfoFromFile(ByVal sFileName As String) As TypeLibInfo
        Throw New COMException("Error loading type library/DLL: " & sFileName, TYPE_E_CANTLOADLIBRARY)
    End Function

    Public Function TypeLibInfoFromRegistry(ByVal sGUID As String, ByVal nMajorVersion As Short, ByVal nMinorVersion As Short, ByVal nLCID As Integer) As TypeLibInfo
        Throw New COMException("Error loading type library/DLL: " & sGUID, TYPE_E_CANTLOADLIBRARY)
    End Function
End Class

Public Class TypeLibInfo
    Public Property GUID As String
    Public Property MajorVersion As Short
    Public Property MinorVersion As Short
    Public Property LCID As Integer
    Public Property ContainingFile As String
    Public ReadOnly Property CoClasses As New List(Of CoClassInfo)
End Class

Public Class CoClassInfo
    Public Property GUID As String
    Public Property Name As String
    Public ReadOnly Property Interfaces As New List(Of InterfaceInfo)
End Class

Public Class InterfaceInfo
    Public Property GUID As String
    Public Property Name As String
End Class
