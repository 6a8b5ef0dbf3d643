Imports EldeLin

'-------------------------------------------------------------------------------
'   CLASS: CSystemsLib
'-------------------------------------------------------------------------------
Public Class CSystemsLib
    Inherits CLibraryBase

    '------------------------------------------------------------------------------
    ' InitError - Initializes the error handlers for this library
    '------------------------------------------------------------------------------
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' Error setup is handed to the shared error module, so handlers use whatever folder
        ' and log file the host supplies here.
        modOTError.InitError(sPath, sLogFile)
    End Sub


    '------------------------------------------------------------------------------
    ' Define a Unique ID for this library
    '------------------------------------------------------------------------------
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' The host identifies this library by this number and the display name by Name, so
            ' keep it stable once plug-ins are in use.
            Return 213
        End Get
    End Property

    '------------------------------------------------------------------------------
    ' Define a Unique Name for this library
    '------------------------------------------------------------------------------
    Public Overrides ReadOnly Property Name() As String
        Get
            ' This name is shown by the host.
            Return "Turtle Trader"
        End Get
    End Property


End Class
