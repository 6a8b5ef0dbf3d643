' Lets the Crystal Reports cache serve the equity subreport, with members that match the
' statistics class above one for one. The cache asks IsCacheable, ShareDBLogonInfo and
' CacheTimeOut whether and how long to keep the report. It takes its key from
' GetCustomizedCacheKey and gets new instances from CreateReport. The file has no Option
' statements, so the project settings apply. Each member logs an exception that
' FilterNativeException accepts and then returns its type's default, and lets any other exception
' propagate.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports EldeLin

<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportEquitySubreport
    Inherits Component
    Implements ICachedReport

    ''' <summary>
    ''' True lets the cache hold subreport instances, and the empty setter ignores any assignment.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Dim nativeInfo As String = String.Empty
            ' Because the filter is evaluated before unwinding, the native exception pointers are
            ' still valid. A filtered-out exception propagates without being logged, and a caught
            ' one makes the getter return False.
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
                ' The subreport's database logon is kept apart from other cached reports, and the
                ' setter cannot change this.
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
                ' The same timeout constant as the statistics report, so both entries expire after
                ' the same span. A caught failure gives TimeSpan.Zero.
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
            Dim rptDoc As CReportEquitySubreport
            ' A new subreport object is built on every call, and it carries this component's Site
            ' so it is hosted in the same container. A caught exception returns Nothing.
            rptDoc = New CReportEquitySubreport()
            rptDoc.Site = Site
            CreateReport = rptDoc
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
        End Try
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim nativeInfo As String = String.Empty
        Try
            ' With no custom key, the cache's default key applies, and RequestContext is ignored.
            GetCustomizedCacheKey = Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
        End Try
    End Function

End Class
