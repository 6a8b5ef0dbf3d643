' Exposes error handling and SDK setup to COM callers by forwarding to modOTError and by storing
' the objects and delegates it is given in module-level globals that other code reads. InitError
' and InitSDK overwrite those globals on each call, so the last call wins.
Imports EldeLin.modMain

<ComClass("BE92CB70-84C2-4554-AA17-EAA78E9BB0E4", "6593D8EB-894F-496A-B7BB-17C22357758B")> _
Public Class CBaseLib

#Region "Public Methods"
    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String, ByVal oMouse As INSMouse, ByVal oProcess As IOTProcessStatus)

        modOTError.InitError(sPath, sLogFileName)

        goMouse = oMouse
        goProcess = oProcess
    End Sub
#End Region

    ' ExceptionlHanding

#Region "Exceptions"
    Public Function ErrorOccurred() As Boolean
        Return modOTError.ErrorOccurred()
    End Function

    Public Sub ResetError()
        modOTError.ResetError()
    End Sub

    ''' <summary>
    ''' Fills sError with the task exception's message only when a task error is flagged; otherwise
    ''' sError keeps its incoming value.
    ''' </summary>
    Public Function TaskErrorOccurred(ByRef sError As String) As Boolean
        If modOTError.TaskErrorOccurred() = True Then
            sError = modOTError.TaskException.Message
            Return True
        End If
        Return False
    End Function

    Public Sub ResetTaskError()
        modOTError.ResetTaskError()
    End Sub
#End Region

#Region "Test"
    Public Sub TestErrorHandling(ByVal bErrorHasBeenSolved As Boolean)
        ' Raises error number -1 when the error is flagged as solved and -2 otherwise, so callers
        ' can test both handling paths.
        Err.Raise(IIf(bErrorHasBeenSolved = True, -1, -2), "CSystemsLib.TestErrorHandling", "Testing error handling")
    End Sub
#End Region


#Region "Filter support"
    Public Sub AddFilterException(ByVal sExceptionTypeName As String)
        modOTError.AddFilterException(sExceptionTypeName)
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
    End Sub
#End Region

    ' BrokerSDK
#Region "Init SDK"
    Public Sub InitSDK(ByVal delCreatePlottable As DelegateCreatePlottable, ByVal delLoadPlottableStrategyBlock As DelegateLoadPlottableStrategyBlock)
        gdelCreatePlottable = delCreatePlottable
        gdelLoadPlottableStrategyBlock = delLoadPlottableStrategyBlock
    End Sub
#End Region

End Class
