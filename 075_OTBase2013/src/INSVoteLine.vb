Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes this interface's COM identity.
''' </summary>
<Guid("983BEF3B-AD17-4747-A6AC-CD5F864F2CC1")> _
Public Interface INSVoteLine
    ' OTVoteLine object
    '
    ' Description:
    ' The OTSignals object is a container for:
    ' - the standard signal line
    ' - the standard filter line (when specified)
    ' - the track lines (when specified)
    ' - the standard record performance information (when specified)



    Function NumVotedSignals(ByVal nPeriodicity As enuPeriodicity, _
                            ByVal nCompression As Short) As Integer

    ''' <summary>
    ''' The arrays are ByRef so the implementation can resize or replace them. Read them from the
    ''' caller's variables after the call, not through a reference held before it.
    ''' </summary>
    Function VotedSignals(ByVal nPeriodicity As enuPeriodicity, _
                         ByVal nCompression As Short, _
                         ByRef anSig() As Integer, _
                         ByRef anRec() As Integer, _
                         ByRef anLongScore() As Short, _
                         ByRef anShortScore() As Short) As Integer

    Function NumOrders(ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short) As Integer
    Function GetOrders(ByVal nPeriodicity As enuPeriodicity, _
                       ByVal nCompression As Short, _
                       ByRef atOrders() As COrderStrategy) As Integer
    Sub VotedStatistics(ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short, _
                        ByRef tStats As TSTATS)
End Interface
