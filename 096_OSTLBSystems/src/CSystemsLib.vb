' Describes the TLB systems library to the host through CLibraryBase overrides: a fixed numeric
' ID, a display name and a menu category, with error logging passed to the shared EldeLin module.
Option Explicit On

Imports EldeLin
Imports EldeLin.CEnumarations

Public Class CSystemsLib

    Inherits CLibraryBase

    ''' <summary>
    ''' Hands error-log setup to the shared EldeLin error module.
    ''' </summary>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        EldeLin.modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 207
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "TLB Systems"
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Return "TLB"
        End Get
    End Property
End Class
