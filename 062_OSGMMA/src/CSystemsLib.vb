' Identifies the library to its host with a fixed ID of 201 and the name "Guppy". Error setup is
' passed on to modOTError.
Option Explicit On
Imports EldeLin

Public Class CSystemsLib : Inherits CLibraryBase

#Region " Overridden methods "
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' The path and log file are passed through unchanged.
        modOTError.InitError(sPath, sLogFile)
    End Sub
#End Region

#Region " Overridden properties "
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 201
        End Get
    End Property
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Guppy"
        End Get
    End Property

#End Region

End Class
