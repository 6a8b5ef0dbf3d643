' Implementers receive UpdateDelegate calls with a compile project kind and report Key and
' StackTrace strings.
Imports EldeLin

Friend Interface ICompileNotification
    Sub UpdateDelegate(ByVal nCompileType As enuVBACompileProject)
    Function Key() As String
    Function StackTrace() As String
End Interface
