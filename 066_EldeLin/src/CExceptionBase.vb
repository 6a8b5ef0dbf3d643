''' <summary>
''' Application exception base that carries an integer error code, which defaults to ERROR_CODE_BASE
''' when no code is given, and offers a helper that walks to the innermost wrapped exception.
''' </summary>
Public MustInherit Class CExceptionBase
    Inherits System.ApplicationException

    Public Sub New(ByVal sMessage As String)
        MyBase.New(sMessage)
    End Sub

    Public Sub New(ByVal sMessage As String, ByVal oInnerException As Exception)
        MyBase.New(sMessage, oInnerException)
    End Sub

    Public Sub New(ByVal nErrorCode As Integer, ByVal sMessage As String)
        ' Appends the code to the message, so code 42 with "Disk full" gives "Disk full (42)"; the
        ' overload with an inner exception keeps the message unchanged.
        MyBase.New(String.Format("{0} ({1})", sMessage, nErrorCode))
        mnErrorCode = nErrorCode
    End Sub

    Public Sub New(ByVal nErrorCode As Integer, ByVal sMessage As String, ByVal oInnerException As Exception)
        MyBase.New(sMessage, oInnerException)
        mnErrorCode = nErrorCode
    End Sub

#Region "Properties and Methods"
    Public Shared Function GetInnerException(ByVal e As Exception) As Exception
        If e.InnerException Is Nothing Then
            Return e
        Else : Return GetInnerException(e.InnerException)
        End If
    End Function

#End Region

#Region "Variables and Constants"
    Public Const ERROR_CODE_BASE = &H80042710

    Private mnErrorCode As Integer = ERROR_CODE_BASE

    ReadOnly Property ErrorCode() As Integer
        Get
            Return mnErrorCode
        End Get
    End Property
#End Region

End Class
