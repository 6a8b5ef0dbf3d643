' Holds two SortedList collections, one of parameters and one of report data, each stored and
' returned through a plain get/set pair; the class is serializable and exposed to COM.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Collections
Imports Microsoft.VisualBasic


<Serializable(), _
Microsoft.VisualBasic.ComClass("3CB8B982-37ED-4AB7-BCDB-39DCE1F9355D", "7661EB1B-4370-4FE7-B885-C1AC2579D353")> Public Class CSFData

#Region "Private Vars"


    Private mcolParam As SortedList
    Private mcolReportData As SortedList

#End Region

#Region "Interface Methods"

    Public Function GetParameterData() As SortedList
        Return mcolParam
    End Function

    ''' <summary>
    ''' Keeps the caller's list reference itself, so later changes the caller makes to that list
    ''' show through GetParameterData.
    ''' </summary>
    Public Sub SetParameterData(ByVal colParam As SortedList)
        mcolParam = colParam
    End Sub

    Public Function GetReportData() As SortedList
        Return mcolReportData
    End Function

    Public Sub SetReportData(ByVal colParam As SortedList)
        mcolReportData = colParam
    End Sub

#End Region



End Class
