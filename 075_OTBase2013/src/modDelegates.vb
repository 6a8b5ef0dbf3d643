''' <summary>
''' Delegate signatures taking no argument or one value of a given type, plus one taking a
''' periodicity and a Short compression; the getter delegates return Single, String or Boolean.
''' </summary>
Public Module modDelegates

    Public Delegate Function DelegateGetSingle() As Single
    Public Delegate Function DelegateGetString() As String
    Public Delegate Function DelegateGetBoolean() As Boolean
    Public Delegate Sub DelegateThreadSynchSub()
    Public Delegate Sub DelegateThreadSynchSubBoolean(ByVal bValue As Boolean)
    Public Delegate Sub DelegateThreadSynchSubInteger(ByVal nValue As Integer)
    Public Delegate Sub DelegateThreadSynchSubPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Public Delegate Sub DelegateThreadSynchSubSingle(ByVal fValue As Single)
    Public Delegate Sub DelegateThreadSynchSubString(ByVal sValue As String)

End Module
