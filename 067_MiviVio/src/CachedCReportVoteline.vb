' Design-time component that lets a caching report source create CReportVoteline instances on
' demand, through the ICachedReport contract. Every policy getter returns a fixed value: caching
' enabled, logon info not shared, and the timeout from CachedReportConstants.DEFAULT_TIMEOUT. The
' setters have empty bodies, so those policies change only by overriding the Overridable members.
' CreateReport builds a new report bound to this component's Site, and GetCustomizedCacheKey
' supplies no key of its own.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports EldeLin

''' <summary>
''' The toolbox icon is the report.bmp resource found in the assembly that defines ExportOptions.
''' </summary>
<ToolboxBitmapAttribute(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportVoteline
    Inherits Component
    Implements ICachedReport

    Private TheReportName As String = String.Empty

    ''' <summary>
    ''' Returns True on each read; assigning False has no effect, so a subclass must override this
    ''' property to disable caching.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            Dim Ret As Boolean
            Dim NativeInfo As String = String.Empty

            Try
                Ret = True
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), NativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & NativeInfo, False)
            End Try

            Return Ret

        End Get

        Set(value As Boolean)

        End Set

    End Property

    ''' <summary>
    ''' False keeps database logon details with each cached report instead of sharing them; this too
    ''' can only be changed by overriding.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Dim Ret As Boolean
            Dim NativeInfo As String = String.Empty

            Try
                Ret = False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), NativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & NativeInfo, False)
            End Try

            Return Ret

        End Get
        Set(value As Boolean)

        End Set

    End Property

    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Dim Ret As System.TimeSpan
            Dim NativeInfo As String = String.Empty

            Try
                ' The timeout comes from a shared constant, so every report using that constant
                ' changes together when it is edited.
                Ret = CachedReportConstants.DEFAULT_TIMEOUT
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), NativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & NativeInfo, False)
            End Try

            Return Ret

        End Get
        Set(value As System.TimeSpan)

        End Set
    End Property

    ''' <summary>
    ''' Each call builds a separate CReportVoteline; if construction fails and the filter accepts
    ''' the exception, the caller receives Nothing.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim Ret As ReportDocument
        Dim NativeInfo As String = String.Empty

        Try
            Dim report As New CReportVoteline

            ' Passing on the component's Site gives the report the same container context; when
            ' the component is not sited this copies Nothing.
            report.Site = Me.Site

            Ret = report
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), NativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & NativeInfo, False)
        End Try

        Return Ret

    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        Dim Ret As String
        Dim NativeInfo As String = String.Empty

        Try
            ' The request argument is not read, so every request yields Nothing and no
            ' report-specific key is added.
            Ret = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), NativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & NativeInfo, False)
        End Try

        Return Ret

    End Function

End Class
