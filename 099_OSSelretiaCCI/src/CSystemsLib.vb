#Region "Imports..."
Imports EldeLin
#End Region

''' <summary>
''' Systems.dll contains the systems implemented using the tools available in Systems_Base.dll
''' </summary> 
''' <remarks>
''' InitError(sPath, sLogFile) - Important! If you do not call this function and make it 
''' call the corresponding function in modError.bas the error handling in the class will not work!
''' 
''' LibraryID is a string which identifies the library uniquely. The average user will never see it
''' </remarks>
Public Class CSystemsLib
    Inherits CLibraryBase

    ''' <summary>
    ''' Initializes the handler for critical errors (should be called once by the host)
    ''' </summary>
    ''' <param name="sPath">Path where all files from OpenSystems should reside. This path is used to locate the error 
    ''' resources (error translations)</param>
    ''' <param name="sLogFile">Log file for raising critical errors and error description for translation</param>
    ''' <remarks>This procedure is required. Please refer to the main help file to get more information on how to
    ''' implement it</remarks>
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
        ' The host calls this once. It only passes both paths on to the shared error module,
        ' and this library's critical error handling depends on that module having them.
        modOTError.InitError(sPath, sLogFile)
    End Sub

    ''' <summary>
    ''' Returns the library's ID. Do not change it!
    ''' </summary>
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            ' This number identifies the library uniquely to the host. Changing it makes the
            ' library appear to be a different one.
            Return 212
        End Get
    End Property

    ''' <summary>
    ''' Returns the library's name
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            ' This is the display name of the library. The ID above is what identifies it.
            Return "SelretiaCCI"
        End Get
    End Property
End Class
