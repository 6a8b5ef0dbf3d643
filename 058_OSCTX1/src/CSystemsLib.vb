Imports EldeLin.enuOT
Imports EldeLin.enuParamType

''' <summary>
''' Library entry that names this plug-in and hands log setup to EldeLin.modOTError.
''' </summary>
Public Class CSystemsLib
    Inherits EldeLin.CLibraryBase
    Public Overrides Sub InitError(sPath As String, sLogFile As String)
        Call EldeLin.modOTError.InitError(sPath, sLogFile)
    End Sub
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return 259
        End Get
    End Property
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "CTX-1"
        End Get
    End Property
End Class
