#Region "Option Statements"

Option Strict On
Option Explicit On 
Option Infer Off

#End Region

Imports EldeLin

''' <summary>
''' Reports this assembly's library ID and name to the base library class, and routes error setup to
''' EldeLin.
''' </summary>
Public Class CSystemsLib

    Inherits EldeLin.CLibraryBase

#Region "CSystemsLib Procedures"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Initiate error handling
    ''' </summary>
    ''' <param name="sPath">Path to the log file</param>
    ''' <param name="sLogFile">Name of the log file</param>
    ''' -----------------------------------------------------------------------------
    Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)

        ' Forwards to the shared EldeLin error module with the log path and file name.
        EldeLin.modOTError.InitError(sPath, sLogFile)

    End Sub

#End Region

#Region "CLibraryBase Procedures"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the library ID
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides ReadOnly Property LibraryID() As Integer
        Get
            Return CSystemsLib.gnLibraryID
        End Get
    End Property

    ''' <summary>
    ''' Public so the ID can be read without an instance; LibraryID returns this same value.
    ''' </summary>
    Public Const gnLibraryID As Integer = 257

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Return the library name
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Fibonacci Trader"
        End Get
    End Property

#End Region

End Class
