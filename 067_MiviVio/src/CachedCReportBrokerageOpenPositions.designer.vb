Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource

<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportBrokerageOpenPositions
    Inherits Component
    Implements ICachedReport
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Dim ErrorInfo As String = String.Empty
            Try
                Return True
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ErrorInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ErrorInfo, False)
            End Try
        End Get
        'The Set method should normally not be overridden.
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Dim ErrorInfo As String = String.Empty
            Try
                Return False
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ErrorInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ErrorInfo, False)
            End Try
        End Get
        'The Set method should normally not be overridden.
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As TimeSpan _
        Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Dim ErrorInfo As String = String.Empty
            Try
                Return CachedReportConstants.DEFAULT_TIMEOUT
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ErrorInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ErrorInfo, False)
            End Try
        End Get
        'The Set method should normally not be overridden.
        Set(ByVal value As TimeSpan)
            ' Do nothing
        End Set
    End Property


    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim ErrorInfo As String = String.Empty
        Try
            Dim rpt As CReportBrokerageOpenPositions = New CReportBrokerageOpenPositions
            rpt.Site = Site
            Return rpt
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ErrorInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ErrorInfo, False)
        End Try
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim key As String = Nothing
        Dim ErrorInfo As String = String.Empty
        'The key is used to look up a cached report from the server.
        'If the incoming request is from Crystal Reports viewer, by default, 
        'ReportName+ReportParameters+UserName+Locale is used as the cache key.
        Try
            Return key
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), ErrorInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ErrorInfo, False)
        End Try
    End Function
End Class
