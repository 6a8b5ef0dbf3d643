' Hooks this stop library into the host through CLibraryBase overrides: it passes the error-log
' path and file on to modOTError, and reports a fixed library ID of zero and a display name.
Option Strict On
Option Explicit On

Imports EldeLin

Public Class CSystemsLib
    Inherits CLibraryBase

    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' Error Object
        modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 0   ' Systems Library ID, don't change the value.
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Realitive Minimum/Maximum Stop"
        End Get
    End Property

End Class
