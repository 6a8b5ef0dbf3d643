Imports System.Math
Imports EldeLin


''' <summary>
'''  This class represents an entry of our custom system library which provides
'''  information to the OneStep engine. You must provide functionality to return a unique
'''  ID, a name and a menu category.
''' </summary>
Public Class CSystemsLib
    Inherits EldeLin.CLibraryBase

    ''' <summary>
    ''' Passes the log path and file name to modOTError, so errors from this library are logged
    ''' there.
    ''' </summary>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        modOTError.InitError(sPath, sLogFile)
    End Sub

    ''' <summary>
    '''  Specifies a unique ID for this library.
    ''' </summary>
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' Must not match the ID of any other library the engine loads.
            Return 235
        End Get
    End Property

    ''' <summary>
    '''  Specifies a unique name for this library.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Money Zone 2"
        End Get
    End Property

    ''' <summary>
    '''  Specifies a menu category for this library.
    ''' </summary>
    Public Overrides ReadOnly Property MenuCategory() As String
        Get
            Return "Money Zone"
        End Get
    End Property
End Class
