''' <summary>
''' Delegate signatures for passing getters and one-argument subs as values. The "ThreadSynch" subs
''' take no argument, or one Boolean, Single, String or Integer, or a periodicity plus a Short
''' compression. Code that must run a call on another thread can wrap it in one of these types.
''' </summary>
Public Module modDelegates

    Public Delegate Function DelegateGetString() As String

    Public Delegate Function DelegateGetBoolean() As Boolean

    Public Delegate Function DelegateGetSingle() As Single

    Public Delegate Sub DelegateThreadSynchSub()

    Public Delegate Sub DelegateThreadSynchSubBoolean(ByVal bValue As Boolean)

    Public Delegate Sub DelegateThreadSynchSubSingle(ByVal fValue As Single)

    Public Delegate Sub DelegateThreadSynchSubString(ByVal sValue As String)

    Public Delegate Sub DelegateThreadSynchSubInteger(ByVal nValue As Integer)

    Public Delegate Sub DelegateThreadSynchSubPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)


End Module
