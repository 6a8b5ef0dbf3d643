Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports [CrystalDecisions].ReportSource
Imports [CrystalDecisions].[CrystalReports].Engine
Imports [CrystalDecisions].Shared
Imports EldeLin.modOTError

<System.Drawing.ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportConsensus
    Inherits Component
    Implements ICachedReport


    Public Sub New()
        MyBase.New()
        Dim sERR As String = String.Empty
    End Sub

    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            Dim sERR As String = String.Empty

            Try
                IsCacheable = True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Dim sERR As String = String.Empty

            Try
                ShareDBLogonInfo = False
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Dim sERR As String = String.Empty

            Try
                CacheTimeOut = CachedReportConstants.DEFAULT_TIMEOUT
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
        Set(ByVal Value As TimeSpan)
        End Set
    End Property

    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim sERR As String = String.Empty

        Try
            'Used the Site property to enable a Report document load at runtime
            ' Context: Prior to the introduction of the Site property, it was not possible to 
            'dynamically load the .rpt from a VB.Net application, when the .rpt file physically 
            'resides in an assembly other than the one in which ReportDocument class is referred.

            Dim rptDoc As New CReportConsensus()
            rptDoc.Site = Me.Site
            CreateReport = rptDoc
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
        End Try
    End Function

    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        Dim sERR As String = String.Empty

        Try
            'This method is optional
            'If this method returns NonNothing, that string value is used as a cache key
            GetCustomizedCacheKey = Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
        End Try
    End Function

End Class
