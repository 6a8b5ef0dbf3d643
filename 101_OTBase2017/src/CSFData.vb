' Holds a parameter list and a report-data list for COM clients and serialization. Each setter
' stores the reference it receives, so later changes by the caller show through the getter. Each
' getter returns Nothing until its setter runs.
Option Explicit On
Imports System

<Serializable(),
ComClass("58863A59-9F93-4451-93CF-018C3E72CE53", "13C39919-F3CB-45B3-89D3-E21E957C72EE")>
Public Class CSFData

    Private mcolParam As SortedList
    Private mcolReportData As System.Collections.SortedList

    Public Function GetParameterData() As SortedList
        Return Me.mcolParam
    End Function
    Public Sub SetParameterData(ByVal colParam As SortedList)
        Me.mcolParam = colParam
    End Sub
    Public Function GetReportData() As SortedList
        Return Me.mcolReportData
    End Function
    Public Sub SetReportData(ByVal colParam As System.Collections.SortedList)
        Me.mcolReportData = colParam
    End Sub

End Class
