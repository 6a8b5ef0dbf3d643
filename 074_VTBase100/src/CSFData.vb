Option Strict Off
Option Explicit On

<Serializable(),
ComClass("950C479F-174D-4937-B5DE-D0F43F6D31FD", "1CCCA624-F3E2-4714-BA2C-84514F809C0F")>
Public Class CSFData

    ''' <summary>
    ''' Both lists are held by reference. The setters store the given list and the getters return
    ''' it, so a caller's later changes show here. Each is Nothing until set.
    ''' </summary>
    Private mcolParam As SortedList
    Private mcolReportData As SortedList

    ' Get the parameter data
    Public Function GetParameterData() As SortedList
        Return mcolParam
    End Function

    ' Set the parameter data
    Public Sub SetParameterData(ByVal colParam As SortedList)
        mcolParam = colParam
    End Sub

    ' Get the report data
    Public Function GetReportData() As SortedList
        Return mcolReportData
    End Function

    ' Set the report data
    Public Sub SetReportData(ByVal colParam As SortedList)
        mcolReportData = colParam
    End Sub
End Class
