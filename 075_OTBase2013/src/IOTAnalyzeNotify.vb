Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM identity of this callback interface. Keep it and the member order for COM
''' implementers already built.
''' </summary>
<Guid("6532D132-EA9A-4765-8043-F8BA5EF01EF3")> _
Public Interface IOTAnalyzeNotify

    ' IOTAnalyzeNotify interface/notes
    '
    ' Description:
    '   This is the interface that should be implemented by objects that
    '   wish to receive information about Analyze changes.

    ' Notes:
    '   The call to NotifyChange is treated like an event, so it should not
    '   be done with the object, only with objects that don't need a lot of speed.
    '   If speed is required, then the IAnalyze object should be stored
    '   in the variable of the object which implements IOTanalyzeNotify.
    '
    '   A change notification always has to be deregistered, otherwise you will
    '   end up with memory leaks!

    '============================================================
    <Guid("DB6B4EA4-A903-4551-963C-6D23AEA6CFC7")> _
    Enum enuAnalysisChangedType
        ''' <summary>
        ''' Implicit values follow declaration order: SeizePtrUsage is 0, PtrChanged 1 and
        ''' StatusChanged 2. These numbers reach subscribers through NotifyChange, so add new
        ''' messages only at the end.
        ''' </summary>
        enuAnalysis_SeizePtrUsage
        enuAnalysis_PtrChanged
        enuAnalysis_StatusChanged
    End Enum

    ' enuAnalysis_SeizePtrUsage
    '   When this message is passed to the subscriber, it tells the subscriber
    '   to immediately free its pointer ( and all other pointers to this analysis object )

    ' enuAnalysis_PtrChanged
    '   When this message is passed to the subscriber, it tells the subscriber
    '   to release the old analysis pointer and set the new one.

    ' enuAnalysis_StatusChanged
    '   When this message is passed to the subscriber, it is telling the
    '   subscriber to update itself to reflect a change in the status
    '   of the analysis document.


    ' Vote/track/filter/order change notification.
    Sub NotifyVote(ByVal oAnalysis As IAnalyze, _
                   ByVal nPeriodicity As enuPeriodicity, _
                   ByVal nCompression As Short)

    ' DSS vote/track/filter/order change notification.
    Sub NotifyVoteDSS(ByVal oAnalysis As IAnalyze, _
                      ByVal nPeriodicity As enuPeriodicity, _
                      ByVal nCompression As Short)

    ' Analysis object being freed.
    Sub NotifyChange(ByVal oAnalysis As IAnalyze, _
                     ByVal nMessage As enuAnalysisChangedType, _
                     ByVal nPeriodicity As enuPeriodicity, _
                     ByVal nCompression As Short)

    ' DSS Analysis object being freed.
    Sub NotifyChangeDSS(ByVal oAnalysis As IAnalyze, _
                        ByVal nMessage As enuAnalysisChangedType, _
                        ByVal nPeriodicity As enuPeriodicity, _
                        ByVal nCompression As Short)
    ' Registers a user defined string in the notification object
    ReadOnly Property Name() As String

End Interface
