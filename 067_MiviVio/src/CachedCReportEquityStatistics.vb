' Lets the Crystal Reports cache serve the equity statistics report by implementing ICachedReport.
' The cache reads IsCacheable, ShareDBLogonInfo and CacheTimeOut to decide whether and for how
' long to keep a report. It calls GetCustomizedCacheKey for a key and CreateReport for a new
' report instance. Every member returns a fixed value, and every setter throws away what it is
' given. Each member uses the same filtered Try, so a caught exception is logged and the member
' returns its type's default instead of its intended value.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports EldeLin

<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportEquityStatistics
    Inherits Component
    Implements ICachedReport

    ''' <summary>
    ''' Returns True so the cache may keep instances, and because the setter is empty, assigning
    ''' False changes nothing.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Dim nativeInfo As String = String.Empty
            ' The When filter runs before the stack unwinds, which is why GetExceptionPointers can
            ' still reach the native exception. If FilterNativeException returns False, the
            ' exception goes to the caller without being logged. If it returns True, the getter
            ' falls through and returns False, the Boolean default.
            Try
                IsCacheable = True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' False means this report's database logon is not shared with other cached
                ' reports, and as above, assignments are ignored.
                ShareDBLogonInfo = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' The timeout comes from the shared constant. If reading it throws and the filter
                ' accepts the exception, the getter returns TimeSpan.Zero instead.
                CacheTimeOut = CachedReportConstants.DEFAULT_TIMEOUT
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As System.TimeSpan)
        End Set
    End Property


    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim nativeInfo As String = String.Empty
        Try
            Dim rptDoc As CReportEquityStatistics
            ' Each call builds a new report object, and the cache owns whatever is returned.
            rptDoc = New CReportEquityStatistics()
            ' Copying this component's Site gives the new report the same hosting container. If an
            ' exception is caught in this block, the function returns Nothing and no report is
            ' produced.
            rptDoc.Site = Site
            CreateReport = rptDoc
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
        End Try
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim nativeInfo As String = String.Empty
        Try
            ' Returning Nothing gives no custom key, so the cache uses its own default key, and
            ' the request argument is never read.
            GetCustomizedCacheKey = Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
        End Try
    End Function

End Class
