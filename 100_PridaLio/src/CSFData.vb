''' <summary>
''' Holds two SortedList collections, one for parameter data and one for report data, behind paired
''' get and set methods; the setters store the reference they are given, so caller and object share
''' the same list.
''' </summary>
<Serializable()> _
<ComClass("51492345-8AD6-45EC-8320-9D4CF7D5E046", "47B8FDD5-D648-4590-8984-48938691A2DE")> _
Public Class CSFData

    Private mcolParam As SortedList
    Private mcolReportData As SortedList

    Public Function GetParameterData() As SortedList
        GetParameterData = mcolParam
    End Function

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
