' Holds two sorted lists, one for parameters and one for report data, behind paired get and set
' methods. Each getter returns Nothing until its setter has run.
Option Explicit On

<Serializable()> _
<Microsoft.VisualBasic.ComClass("1A00DC23-629C-4754-88FF-32F825C826E3", "A16F5A13-5201-4207-AEE5-C1764000D7D2")> _
Public Class CSFData
    Private mcolParam As SortedList

    Private mcolReportData As SortedList

    ' public interface
    Public Function GetParameterData() As SortedList
        GetParameterData = mcolParam
    End Function

    Public Sub SetParameterData(ByVal colParam As SortedList)
        ' Stores a reference to the caller's list, so later changes to that list show through
        ' GetParameterData.
        mcolParam = colParam
    End Sub

    Public Function GetReportData() As SortedList
        GetReportData = mcolReportData
    End Function

    Public Sub SetReportData(ByVal colParam As SortedList)
        mcolReportData = colParam
    End Sub



End Class
