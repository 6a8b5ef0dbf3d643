' Registers this system library with the host, supplying its display name and fixed ID and passing
' error-log setup to the shared error module.
Imports System

Public Class CSystemsLib
    Inherits EldeLin.CLibraryBase

    Public Const gnLibraryID As Integer = 224

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        EldeLin.modOTError.InitError(sPath, sLogFile)
    End Sub
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Fulcrum System"
        End Get
    End Property
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return gnLibraryID
        End Get
    End Property

End Class
