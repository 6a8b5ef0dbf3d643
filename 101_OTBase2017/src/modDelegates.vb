''' <summary>
''' Declares delegate signatures only: parameterless, or taking one Integer, String, Boolean,
''' Single, or a periodicity with Short compression, plus getters returning Boolean, String or
''' Single; nothing here invokes them.
''' </summary>
Public Module modDelegates
  Public Delegate Sub DelegateThreadSynchSub()
  Public Delegate Sub DelegateThreadSynchSubInteger(nValue As Integer)
  Public Delegate Sub DelegateThreadSynchSubString(sValue As String)
  Public Delegate Sub DelegateThreadSynchSubBoolean(bValue As Boolean)
  Public Delegate Sub DelegateThreadSynchSubPC(nPeriodicity As enuPeriodicity, nCompression As Short)
  Public Delegate Sub DelegateThreadSynchSubSingle(fValue As Single)
  Public Delegate Function DelegateGetBoolean() As Boolean
  Public Delegate Function DelegateGetString() As String
  Public Delegate Function DelegateGetSingle() As Single
End Module
