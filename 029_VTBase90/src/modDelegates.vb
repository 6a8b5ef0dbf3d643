' Declares delegate types: three parameterless functions that return a String, Boolean or Single,
' and six subs taking nothing, a Boolean, an Int32, a periodicity with an Int16 compression, a
' Single or a String.
Option Strict On
Option Explicit On

Public Module modDelegates

    Public Delegate Function DelegateGetString() As String
    Public Delegate Function DelegateGetBoolean() As Boolean
    Public Delegate Function DelegateGetSingle() As Single

    Public Delegate Sub DelegateThreadSynchSub()
    Public Delegate Sub DelegateThreadSynchSubBoolean(ByVal bValue As Boolean)
    Public Delegate Sub DelegateThreadSynchSubInteger(ByVal nValue As Int32)
    ''' <summary>
    ''' The Int16 compression limits values to the range -32768 to 32767.
    ''' </summary>
    Public Delegate Sub DelegateThreadSynchSubPC(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16)
    Public Delegate Sub DelegateThreadSynchSubSingle(ByVal fValue As Single)
    Public Delegate Sub DelegateThreadSynchSubString(ByVal sValue As String)

End Module
