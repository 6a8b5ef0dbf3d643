Imports System.Runtime.InteropServices

<Guid("06F4E2A5-CE96-45C2-800D-EA1E56F48809")> _
Public Interface IOTRTData
    ''' <summary>
    ''' Both arguments are ByRef, so the callee may replace the caller's array and formula.
    ''' </summary>
    Function GetData(ByRef Symbols() As String, ByRef VBAFormula As String) As IVBScriptObject      ' array of optimal weights as fractions of 1 summing 1
    Property VBAFormula() As String
End Interface
