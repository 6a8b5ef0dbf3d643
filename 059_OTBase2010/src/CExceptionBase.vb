''' <summary>
''' Application exception that carries an integer error code next to its message; constructors that
''' take no code use ERROR_CODE_BASE.
''' </summary>
Public MustInherit Class CExceptionBase
    Inherits System.ApplicationException

    Public Const ERROR_CODE_BASE As Integer = Integer.MinValue + &H42710 'Error code integer values just above the Integer.MinValue are reserved and should not be used. 
#Region "Private variables"
    Private mnErrorCode As Integer
#End Region

#Region "Constructors"
    Public Sub New(ByVal sMessage As String)
        MyBase.New(sMessage)
        mnErrorCode = ERROR_CODE_BASE
    End Sub

    Public Sub New(ByVal sMessage As String, ByVal oInnerException As Exception)
        MyBase.New(sMessage, oInnerException)
        mnErrorCode = ERROR_CODE_BASE
    End Sub

    Public Sub New(ByVal nErrorCode As Integer, ByVal sMessage As String)
        ' Only this constructor appends the code to the message, e.g. "Disk full (42)"; the
        ' overload with an inner exception keeps the message unchanged.
        MyBase.New(String.Format("{0} ({1})", sMessage, nErrorCode))
        mnErrorCode = nErrorCode
    End Sub
    Public Sub New(ByVal nErrorCode As Integer, ByVal sMessage As String, ByVal oInnerException As Exception)
        MyBase.New(sMessage, oInnerException)
        mnErrorCode = nErrorCode
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return mnErrorCode
        End Get
    End Property
#End Region

#Region "Functions"
    ''' <summary>
    ''' Recurses until an exception has no inner exception and returns that innermost one, or e
    ''' itself when it has none; a null e throws NullReferenceException.
    ''' </summary>
    Public Shared Function GetInnerException(ByVal e As Exception) As Exception
        If e.InnerException Is Nothing Then
            Return e
        End If
        Return GetInnerException(e.InnerException)
    End Function
#End Region

End Class
