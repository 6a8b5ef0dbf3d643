' Supplies cached copies of CReportPerformanceDetail through the ICachedReport contract as a
' designer component. Its properties report fixed settings: caching on, database logon info
' unshared, and the default timeout. Their setters discard the value. CreateReport builds each new
' report. Every member runs its body inside a Try whose catch filter calls
' modOTError.FilterNativeException, and logs through modOTError.LogError only when that filter
' returns True.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' The toolbox icon is the resource "report.bmp", looked up by the type ExportOptions.
''' </summary>
<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportPerformanceDetail
    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            ' i starts empty and goes to the exception filter. The catch then appends it after the
            ' native-info header in the logged stack text.
            Dim i As String = String.Empty
            Try
                ' After a logged error the getter returns False, turning caching off.
                Return True
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Dim i As String = String.Empty
            Try
                ' False keeps database logon info unshared between cached copies.
                Return False
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Dim i As String = String.Empty
            Try
                ' If a filtered error is logged, no Return runs and the getter yields the default
                ' TimeSpan, which is zero.
                Return CachedReportConstants.DEFAULT_TIMEOUT
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
        Set(ByVal Value As TimeSpan)
        End Set
    End Property

    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim i As String = String.Empty
        Try
            ' The new report takes this wrapper's Site so both sit in the same container; if a
            ' filtered error is logged instead, the function returns Nothing.
            Dim rpt As CReportPerformanceDetail = New CReportPerformanceDetail
            rpt.Site = Me.Site
            CreateReport = rpt
        Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
            modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
        End Try
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        Dim i As String = String.Empty
        Try
            ' Nothing leaves the cache key to the reporting engine's default, so no request data
            ' shapes the key here.
            Return Nothing
        Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
            ' After logging, the function returns Nothing, which matches its normal result.
            modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
        End Try
    End Function

End Class
