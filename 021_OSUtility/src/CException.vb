''' <summary>
''' Exception type with no members of its own; each constructor passes its message, optional error
''' code and optional inner exception unchanged to EldeLin.CExceptionBase.
''' </summary>
Public Class CException : Inherits EldeLin.CExceptionBase

    'CLASS METHODS

    Public Sub New(ByVal sMessage As String)

        MyBase.New(sMessage)

    End Sub

    Public Sub New(ByVal sMessage As String, ByVal oInnerException As Exception)

        MyBase.New(sMessage, oInnerException)

    End Sub
    ''' <summary>
    ''' In the error-code overloads the integer code comes before the message.
    ''' </summary>
    Public Sub New(ByVal nErrorCode As Integer, ByVal sMessage As String)

        MyBase.New(nErrorCode, sMessage)

    End Sub

    Public Sub New(ByVal nErrorCode As Integer, ByVal sMessage As String, ByVal oInnerException As Exception)

        MyBase.New(nErrorCode, sMessage, oInnerException)

    End Sub


End Class
