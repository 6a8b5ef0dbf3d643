' Carries a parameter SortedList and a report-data SortedList through paired get and set methods,
' and is serializable and exposed to COM.
Option Explicit On

<Serializable(), ComClass("27A2DF08-2954-43BC-9993-6D62828743F0", "ADCD9BAA-2AA5-4436-8645-38B537B6F5EB")>
Public Class CSFData

    Private mcolParam As SortedList
    Private mcolReportData As SortedList

    Public Function GetParameterData() As SortedList
        GetParameterData = mcolParam
    End Function

    ''' <summary>
    ''' Stores the caller's reference, not a copy, and both getters return Nothing until the
    ''' matching setter has run.
    ''' </summary>
    Public Sub SetParameterData(ByVal colParam As SortedList)
        mcolParam = colParam
    End Sub

    Public Function GetReportData() As SortedList
        GetReportData = mcolReportData
    End Function

    Public Sub SetReportData(ByVal colParam As SortedList)
        mcolReportData = colParam
    End Sub

End Class
