' Holds two SortedList references, one for parameter data and one for report data, behind
' COM-visible get/set pairs. Each setter stores the caller's list reference and each getter hands
' that same reference back, so everyone who gets a list works on the one object last passed in.
' Every accessor runs inside a Try whose Catch filter first calls FilterNativeException with the
' native exception pointers, which fills sNatErrStack. Only exceptions the filter accepts are
' logged through LogError and swallowed; the rest propagate to the caller.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
'This COM interface is left here for historical reasons
'(so a chart guy can write his own chart UI in any language).
<Serializable()> _
<ComClass("41200164-0D3C-4F42-B176-D59962CCBBE2", "F2CC442B-C2B7-46C8-9DC5-42F01F431CE7")> _
Public Class CSFData

    ''' <summary>
    ''' Stays Nothing until SetParameterData is called, and GetParameterData returns Nothing until
    ''' then.
    ''' </summary>
    Private mcolParam As SortedList
    ''' <summary>
    ''' Stays Nothing until SetReportData is called; it is set and read only through SetReportData
    ''' and GetReportData.
    ''' </summary>
    Private mcolReportData As SortedList

    Public Function GetParameterData() As SortedList
        Const cProcName As String = "GetParameterData"
        Dim sNatErrStack As String = String.Empty

        Try
            GetParameterData = mcolParam

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNatErrStack)
            ' The logged text joins the managed stack trace with the native stack that the filter
            ' wrote into sNatErrStack.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNatErrStack, False)
        End Try
    End Function

    Public Sub SetParameterData(ByVal colParam As SortedList)
        Const cProcName As String = "SetParameterData"
        Dim sNatErrStack As String = String.Empty

        Try
            mcolParam = colParam

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNatErrStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNatErrStack, False)
        End Try
    End Sub

    Public Function GetReportData() As SortedList
        Const cProcName As String = "GetReportData"
        Dim sNatErrStack As String = String.Empty

        Try
            GetReportData = mcolReportData

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNatErrStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNatErrStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Despite the name colParam, the argument here is the report list and is stored in
    ''' mcolReportData, not mcolParam.
    ''' </summary>
    Public Sub SetReportData(ByVal colParam As SortedList)
        Const cProcName As String = "SetReportData"
        Dim sNatErrStack As String = String.Empty

        Try
            mcolReportData = colParam

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNatErrStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNatErrStack, False)
        End Try
    End Sub
End Class
