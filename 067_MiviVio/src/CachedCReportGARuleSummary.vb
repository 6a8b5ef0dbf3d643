' Wraps CReportGARuleSummary in a Component that the Crystal Reports caching support can use
' through ICachedReport: it declares the report cacheable, keeps database logon information
' unshared, takes its expiry from CachedReportConstants.DEFAULT_TIMEOUT and builds a new report
' instance whenever one is asked for. Every setter ignores its value, so this configuration can
' change only by overriding the Overridable members in a subclass.
Imports EldeLin
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>
''' The toolbox icon is the report.bmp resource looked up relative to the ExportOptions type.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportGARuleSummary
    Inherits Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Return True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Do nothing
        End Set
    End Property


    ''' <summary>
    ''' Returning False keeps database logon information from being shared between cached report
    ''' instances.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Return False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Do nothing
        End Set
    End Property


    ''' <summary>
    ''' Expiry is the shared DEFAULT_TIMEOUT constant rather than a value specific to this report.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Return CachedReportConstants.DEFAULT_TIMEOUT
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As TimeSpan)
            ' Do nothing
        End Set
    End Property


    ''' <summary>
    ''' If the filter accepts an exception, it is logged and the function ends without a Return, so
    ''' the caller receives Nothing instead of a report.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim nativeInfo As String = String.Empty
        Try
            ' A new report object is made on each call; copying Site gives it the same container
            ' as this component.
            Dim rpt As ReportDocument = New CReportGARuleSummary
            rpt.Site = Site
            Return rpt
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
        End Try
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        Dim nativeInfo As String = String.Empty
        Try
            Dim key As String
            ' The following is the default cache key and 
            ' returning null will force the Cyrstal Reports cache 
            ' manager to use this default internally
            key = Nothing
            Return key
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
        End Try
    End Function

End Class
