'
'   Description:    Systems library interface.
'
'

Imports EldeLin

Public Class CSystemsLib
    Inherits EldeLin.CLibraryBase

    ''' <summary>
    ''' This is a constant, so the id can be used without an instance. LibraryID returns this same
    ''' value.
    ''' </summary>
    Public Const gnLibraryID As Integer = 250

    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            LibraryID = gnLibraryID
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Name = "Ichimoku Cloud Module"
        End Get
    End Property

    ''' <summary>
    ''' Passes the path and log file to EldeLin.InitError unchanged.
    ''' </summary>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        EldeLin.InitError(sPath, sLogFile)
    End Sub

End Class
