''' <summary>
''' The error handling of this library as the host sets it up for each SDK library (098
''' CVotingEngineLib InitError, AddFilterException, ErrorOccurred, ResetError); it hands on to
''' modOTError, which the language functions log through.
''' </summary>
Public Module modErrorLanguage

    Public Sub InitError(ByVal sPath As String, ByVal sLogFileName As String)
        modOTError.InitError(sPath, sLogFileName)
    End Sub

    Public Sub AddFilterException(ByVal sExceptionTypeName As String, ByVal nErrorNr As Integer)
        modOTError.AddFilterException(sExceptionTypeName, nErrorNr)
    End Sub

    Public Function ErrorOccurred() As Boolean
        Return modOTError.ErrorOccurred()
    End Function

    Public Sub ResetError()
        modOTError.ResetError()
    End Sub

End Module
