' Identifies this library to the host by a fixed ID and display name, and routes error setup to
' the shared error module.
Option Explicit On


Imports EldeLin.modOTError
Imports EldeLin

Public Class CSystemsLib
    Inherits CLibraryBase

    Public Overrides Sub InitError(sPath As String, sLogFile As String)

        modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get


            Return &HCC
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get


            Return "Welvovex KST"
        End Get
    End Property
End Class
