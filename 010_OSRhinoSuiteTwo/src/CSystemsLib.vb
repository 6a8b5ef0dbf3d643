' Identifies this library to the host. Error-reporting setup is handed to modOTError, and fixed
' read-only properties return the numeric ID 303, the menu category and the library name.
Option Explicit On
Imports EldeLin

Public Class CSystemsLib
    Inherits [CLibraryBase]

    Public Overrides Sub InitError(sPath As String, sLogFile As String)
        '*** Make call to initialize the Error Reporting object in the OpenSystemsBase user control ***
        Call modOTError.InitError(sPath, sLogFile)
    End Sub

    Public Overrides ReadOnly Property LibraryID As Integer
        Get
            Return 303
        End Get
    End Property

    Public Overrides ReadOnly Property MenuCategory As String
        Get
            Return "Rhino Method Suite"
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Rhino Method Suite Two"
        End Get
    End Property

End Class
