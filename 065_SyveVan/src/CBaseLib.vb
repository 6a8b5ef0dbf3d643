' Exposes a COM-visible facade that forwards error handling to modOTError and keeps the mouse,
' process-status object and plottable-factory delegate in shared globals for other code to read.
' InitError sets the log location and those globals, and the other error members query, clear or
' configure the same module state.
Option Strict Off
Option Explicit On

Imports ValtaVan.Scripting




''' <summary>
''' The two GUIDs fix the COM class and interface identities, so changing them gives the class a new
''' COM identity.
''' </summary>
<ComClass("46DA143A-5853-4C46-A391-750D2B6E12F8", "C5C2D8B7-850D-4838-97F1-84DC0A6F44E1")> _
Public Class CBaseLib

#Region "Error Handler"
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String, ByVal oMouse As INSMouse, ByVal oProcess As IOTProcessStatus)
        Call modOTError.InitError(sPath, sLogFileName)

        goMouse = oMouse
        goProcess = oProcess
    End Sub
    Public Function ErrorOccurred() As Boolean
        ErrorOccurred = modOTError.ErrorOccurred
    End Function
    Public Sub ResetError()
        Call modOTError.ResetError()
    End Sub
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        ' Raises error number -1 when the flag is True and -2 otherwise, so the handler can be
        ' exercised with either code.
        Err.Raise(IIf(bErrorHasBeenSolved, -1, -2), "CSystemsLib.TestErrorHandling", "Testing error handling")
    End Sub
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        Call modOTError.AddFilterException(sExceptionTypeName)
    End Sub
    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        Call modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
    End Sub
#End Region

#Region "Chart"
    ''' <summary>
    ''' initializes my sdk, so that higher level libraries can draw algos in my chart
    ''' </summary>
    ''' <param name="delCreatePlottable">the function pointer tothe "function"</param>
    ''' <remarks></remarks>
    Public Sub InitSDK(ByVal delCreatePlottable As DelegateCreatePlottable)
        gdelCreatePlottable = delCreatePlottable
    End Sub
#End Region

End Class
