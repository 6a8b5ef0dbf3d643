' Exposes MiviVio.CReportConsensusBin to the Crystal Reports caching service as a component that
' can sit in a designer. CreateReport builds a new report on each call and hands it this
' component's site. The cache properties return fixed values and GetCustomizedCacheKey returns
' Nothing. Each getter and function wraps its body in a filtered Try that logs through
' EldeLin.modOTError.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

''' <summary>
''' The toolbox icon is the resource "report.bmp", looked up beside the ExportOptions type.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportConsensusBin
    Inherits Component
    Implements ICachedReport

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The getter always reports True because the setter stores nothing.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Dim nativeInfo As String = String.Empty
            Try
                IsCacheable = True
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                ' After logging, the getter falls through and returns False, the default for
                ' Boolean.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns False, so a report built from this source does not take on other
    ''' reports' database logon details.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ShareDBLogonInfo = False
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' The timeout is always the library default. Values assigned through the setter are ignored.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Dim nativeInfo As String = String.Empty
            Try
                CacheTimeOut = CachedReportConstants.DEFAULT_TIMEOUT
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As TimeSpan)
        End Set
    End Property

    ''' <summary>
    ''' A new report instance is built on each call, so callers never share one object through this
    ''' method.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim nativeInfo As String = String.Empty
        Try
            Dim rpt As New MiviVio.CReportConsensusBin
            ' Giving the report this component's site places it in the same designer container.
            CType(rpt, ReportDocument).Site = Me.Site

            Return rpt
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
            ' If a caught exception is logged here, the function returns Nothing instead of a
            ' report.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
        End Try
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim nativeInfo As String = String.Empty
        Try
            Dim key As String

            ' Default implementation ignores the 'request' parameter and 
            ' constructs a key based on the name and type of report
            key = Nothing

            Return key
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
        End Try
    End Function

End Class
