' Declares delegate signatures. The Sub delegates take no argument, one value or a periodicity and
' compression pair. The Function delegates take nothing and return one value.
Option Explicit On

Public Module modDelegates

    Public Delegate Sub DelegateThreadSynchSub()
    Public Delegate Sub DelegateThreadSynchSubString(ByVal sValue As String)
    Public Delegate Sub DelegateThreadSynchSubInteger(ByVal nValue As Integer)
    Public Delegate Sub DelegateThreadSynchSubSingle(ByVal fValue As Single)
    ''' <summary>
    ''' Carries two values in one call, an enuPeriodicity and a Short compression, unlike the
    ''' single-value subs.
    ''' </summary>
    Public Delegate Sub DelegateThreadSynchSubPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Public Delegate Sub DelegateThreadSynchSubBoolean(ByVal bValue As Boolean)
    ''' <summary>
    ''' These getters take no arguments, so a caller can read one value back through a delegate.
    ''' </summary>
    Public Delegate Function DelegateGetString() As String
    Public Delegate Function DelegateGetBoolean() As Boolean
    Public Delegate Function DelegateGetSingle() As Single

End Module
