Option Strict Off
Option Explicit On

Imports EldeLin

''' <summary>
''' The library's identity comes from gnLibraryID and Name; error setup is handed off to modOTError.
''' </summary>
Public Class CSystemsLib
    Inherits CLibraryBase
    'This class inherits from CLibraryBase which contains the base classes to support creating 
    'a library of systems.

    'The identifier of the library.
    Public Const gnLibraryID As Integer = 239

    'The InitError sub initializes the error handling of the library.
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' The path and log file name are passed through unchanged.
        modOTError.InitError(sPath, sLogFile)
    End Sub

    'The LibraryID property must be mapped to the ID constant at the top of this file.
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' Returning the constant keeps this property and any code that reads gnLibraryID in
            ' agreement.
            Return gnLibraryID
        End Get
    End Property

    'The Name property is a String value with the name of the library.
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Advanced Cycle Trader" 'Return the name of your library here.
        End Get
    End Property

End Class
