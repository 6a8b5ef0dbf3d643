''' <summary>
''' Declares delegate signatures for subs taking nothing, one Integer, String, Single or Boolean, or
''' a periodicity and compression pair, plus parameterless functions returning Boolean, String or
''' Single. The module holds no state and invokes none of them.
''' </summary>
Public Module modDelegates

    Public Delegate Sub DelegateThreadSynchSub()
    Public Delegate Sub DelegateThreadSynchSubInteger(ByVal nValue As Integer)
    Public Delegate Sub DelegateThreadSynchSubString(ByVal sValue As String)
    Public Delegate Sub DelegateThreadSynchSubSingle(ByVal fValue As Single)
    Public Delegate Sub DelegateThreadSynchSubBoolean(ByVal bValue As Boolean)
    Public Delegate Sub DelegateThreadSynchSubPC(ByVal nPeriodicity As enuPeriodicity, _
                                                 ByVal nCompression As Int16)

    Public Delegate Function DelegateGetBoolean() As Boolean
    Public Delegate Function DelegateGetString() As String
    Public Delegate Function DelegateGetSingle() As Single

End Module
