' Delegate types grouped under thread synchronization. The getters return a Boolean, Single or
' String, and the subroutines take no argument or a single Boolean, Integer, Single or String. One
' subroutine takes a periodicity together with a compression.
Option Strict Off
Option Explicit On

Module modDelegates
    '.. thread synch types ------------------------------------------------------------------------------------------------
    Public Delegate Function DelegateGetBoolean() As Boolean
    Public Delegate Function DelegateGetSingle() As Single
    Public Delegate Function DelegateGetString() As String

    '.. thread synch subroutines ------------------------------------------------------------------------------------------
    Public Delegate Sub DelegateThreadSynchSub()
    Public Delegate Sub DelegateThreadSynchSubBoolean(ByVal bValue As Boolean)
    Public Delegate Sub DelegateThreadSynchSubInteger(ByVal nValue As Integer)
    ''' <summary>
    ''' Periodicity and compression travel together, so both arrive in one call.
    ''' </summary>
    Public Delegate Sub DelegateThreadSynchSubPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Public Delegate Sub DelegateThreadSynchSubSingle(ByVal fValue As Single)
    Public Delegate Sub DelegateThreadSynchSubString(ByVal sValue As String)
End Module
