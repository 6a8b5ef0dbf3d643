' Serves the Crystal Reports caching layer through ICachedReport: it builds new
' CReportEquityTrades documents and reports fixed cache settings (cacheable, no shared database
' logon, the default timeout, no custom key). Each member runs its body inside a Try whose Catch
' filter passes native exception pointers to FilterNativeException before LogError records the
' error. If that catch path is taken and LogError returns, the member ends without a Return and
' yields its type's default (False, a zero TimeSpan, or Nothing). Setters discard their value, so
' these settings change only by overriding.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports EldeLin.modOTError
Imports System

<Global.System.Drawing.ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportEquityTrades
    Inherits Component
    Implements ICachedReport

    Public Sub New()
        Dim stack As String = String.Empty
    End Sub

    ''' <summary>
    ''' The getter always reports True and the setter ignores assignments.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            Dim stack As String = String.Empty
            Try
                Return True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                ' The When filter runs before the stack unwinds, while
                ' Marshal.GetExceptionPointers still refers to the current exception; stack holds
                ' whatever the filter left in it.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' A False result means the report's database logon info is not shared.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Dim stack As String = String.Empty
            Try
                Return False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Dim stack As String = String.Empty
            Try
                ' The value comes from CachedReportConstants, so it follows any change there.
                Return CachedReportConstants.DEFAULT_TIMEOUT
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
        End Get
        Set(ByVal Value As TimeSpan)
        End Set
    End Property

    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements ICachedReport.CreateReport
        Dim stack As String = String.Empty
        Try
            Dim rpt As New CReportEquityTrades()
            ' The new report gets this component's Site, so it uses the same container services.
            rpt.Site = Me.Site
            Return rpt
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
        End Try
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        Dim stack As String = String.Empty
        Try
            ' Nothing means no request-specific cache key is supplied.
            Return Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
        End Try
    End Function
End Class
