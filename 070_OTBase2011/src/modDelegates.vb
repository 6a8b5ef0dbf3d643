' Delegate types for callbacks that take no argument, one Integer, String, Single or Boolean, or a
' periodicity and compression pair, plus three that return a String, Single or Boolean.
Option Strict Off
Option Explicit On
Module modDelegates
    Public Delegate Sub DelegateThreadSynchSub()
    Public Delegate Sub DelegateThreadSynchSubInteger(ByVal nValue As Integer)
    Public Delegate Sub DelegateThreadSynchSubString(ByVal sValue As String)
    Public Delegate Sub DelegateThreadSynchSubSingle(ByVal fValue As Single)
    Public Delegate Sub DelegateThreadSynchSubBoolean(ByVal bValue As Boolean)
    Public Delegate Sub DelegateThreadSynchSubPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Public Delegate Function DelegateGetString() As String
    Public Delegate Function DelegateGetSingle() As Single
    Public Delegate Function DelegateGetBoolean() As Boolean
End Module
