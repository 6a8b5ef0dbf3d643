' Describes this library to its host: proprietary, ID 220, the same number each system here
' registers with, named "NSP-33", and with error logging handed to modOTError.
Imports EldeLin

Public Class CSystemsLib
    Inherits CLibraryBase

    Public Overrides Sub InitError(ByVal sPath As String, sLogFile As String)
        EldeLin.modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property Proprietary As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property LibraryID As Integer
        Get
            Return 220
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "NSP-33"
        End Get
    End Property


End Class
