' Wraps the brokerage-accounts report as a designer component that a Crystal Reports cache reaches
' through ICachedReport. It marks the report as cacheable with the library's default timeout, does
' not share database logon info, supplies no custom cache key, and builds a fresh
' CReportBrokerageAccounts in CreateReport. Every member uses the same filtered Try and LogError
' wrapper as the report class, and all setters ignore their value.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports EldeLin

''' <summary>
''' The toolbox icon is the report.bmp resource taken from the assembly that defines ExportOptions.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportBrokerageAccounts
    Inherits Component
    Implements ICachedReport

    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            Dim sEMsg As String = String.Empty
            Try
                Return True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Fixed at False; the setter does not change it.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Dim sEMsg As String = String.Empty
            Try
                Return False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Do nothing
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Dim sEMsg As String = String.Empty
            Try
                ' Returns the library-wide default timeout constant rather than a value set for
                ' this report.
                Return CachedReportConstants.DEFAULT_TIMEOUT
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
            End Try
        End Get
        Set(ByVal Value As System.TimeSpan)
            ' Do nothing
        End Set
    End Property

    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim sEMsg As String = String.Empty
        Try
            ' Each call creates a new report instance, and copying Site attaches it to the same
            ' site as this component. When this component is not sited, Site is Nothing.
            Dim CrReport As New CReportBrokerageAccounts
            CrReport.Site = Me.Site
            Return CrReport
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
        End Try
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        Dim sEMsg As String = String.Empty
        Try
            ' Returns Nothing for every request and never reads the request argument, so no
            ' per-request key is supplied.
            Return Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
        End Try
    End Function
End Class
