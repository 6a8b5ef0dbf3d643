Option Strict Off
Option Explicit On

''' <summary>
''' The two GUIDs fix the COM class and interface identities, so changing them breaks clients
''' already bound to this class.
''' </summary>
<Serializable(), ComClass("E1BD7949-00A3-43D4-AD85-8AB6FBBEB7C1", "F0DAFAF4-A296-4268-B5FF-FE11B970F28B")> Public Class CSFData

    Dim mcolParam As SortedList
    Dim mcolReportData As SortedList

    Public Function GetParameterData() As SortedList
        GetParameterData = mcolParam
    End Function

    Public Sub SetParameterData(ByVal colParam As SortedList)
        ' Keeps the caller's list reference, so later changes on either side are shared.
        mcolParam = colParam
    End Sub

    Public Function GetReportData() As SortedList
        GetReportData = mcolReportData
    End Function
    Public Sub SetReportData(ByVal colParam As SortedList)
        'Called by Auto Optimizer once one run of the underlying data is completed.  Can be used to 
        'save reporting data for review by Auto Optimizer after hte completion of the run.
        'For instance, in writing a very generic SF an script, several parameter values may have been
        'calculated during the operation of the underlyging system.  Those values may be saved in
        'a SortedList object and passed back to Auto Optimizer after the execution. 

        mcolReportData = colParam

    End Sub

End Class
