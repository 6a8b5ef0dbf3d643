''' <summary>
''' Declares delegate signatures so that methods can be stored and invoked through typed references.
''' There are three parameterless functions, returning Boolean, Single or String. The subs take
''' nothing, one Boolean, Integer, Single or String, or a periodicity with a Short compression.
''' </summary>
Public Module modDelegates

    Public Delegate Function DelegateGetBoolean() As Boolean

    Public Delegate Function DelegateGetSingle() As Single

    Public Delegate Function DelegateGetString() As String

    Public Delegate Sub DelegateThreadSynchSub()

    Public Delegate Sub DelegateThreadSynchSubBoolean(ByVal bValue As Boolean)

    Public Delegate Sub DelegateThreadSynchSubInteger(ByVal nValue As Integer)

    Public Delegate Sub DelegateThreadSynchSubPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Public Delegate Sub DelegateThreadSynchSubSingle(ByVal fValue As Single)

    Public Delegate Sub DelegateThreadSynchSubString(ByVal sValue As String)

End Module
