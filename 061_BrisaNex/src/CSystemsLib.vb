' Registers this library with the host by overriding CLibraryBase members: error-log setup
' forwards to modOTError, and the ID, name and menu category are fixed constants.
Imports System

Imports EldeLin

Public Class CSystemsLib
    Inherits CLibraryBase

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' The ID is a hard-coded constant, so changing it changes how the host identifies this
            ' library.
            Return 226
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Money Zone Indicators"
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Return "Money Zone"
        End Get
    End Property
End Class
