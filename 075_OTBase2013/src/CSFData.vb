''' <summary>
''' Holds a parameter sorted list and a report-data sorted list for COM callers, and can be
''' serialized. Each setter stores the caller's list reference, and each getter hands that same
''' reference back, so both lists are Nothing until they are set.
''' </summary>
<ComClass("EC815E9C-597E-4F2C-BDEC-4167F914D0B5", "044F5304-24B1-40FB-A078-64BD0D801DDD"), Serializable()> _
Public Class CSFData
    Private mcolParam As SortedList
    Private mcolReportData As SortedList

    Public Function GetParameterData() As System.Collections.SortedList
        GetParameterData = mcolParam
    End Function

    Public Sub SetParameterData(ByVal colParam As System.Collections.SortedList)
        mcolParam = colParam
    End Sub

    Public Function GetReportData() As System.Collections.SortedList
        GetReportData = mcolReportData
    End Function

    Public Sub SetReportData(ByVal colParam As System.Collections.SortedList)
        mcolReportData = colParam
    End Sub
End Class
