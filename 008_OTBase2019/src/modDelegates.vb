' Declares delegate shapes for parameterless getters and for subs taking zero or one argument, so
' methods matching them can be passed as values.
Option Strict On
Option Explicit On
Public Module modDelegates
    Public Delegate Function DelegateGetBoolean() As Boolean

    Public Delegate Function DelegateGetSingle() As Single

    Public Delegate Function DelegateGetString() As String

    Public Delegate Sub DelegateThreadSynchSub()

    Public Delegate Sub DelegateThreadSynchSubBoolean(ByVal bValue As Boolean)

    Public Delegate Sub DelegateThreadSynchSubInteger(ByVal nValue As Integer)

    ''' <summary>
    ''' This is the only delegate here with two parameters, a periodicity and a Short compression.
    ''' </summary>
    Public Delegate Sub DelegateThreadSynchSubPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    Public Delegate Sub DelegateThreadSynchSubSingle(ByVal fValue As Single)

    Public Delegate Sub DelegateThreadSynchSubString(ByVal sValue As String)

End Module
