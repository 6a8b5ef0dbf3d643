' Connects CReportBrokerageClosedPositions to the Crystal Reports caching interface ICachedReport.
' It declares the report cacheable with the library's default timeout, keeps database logon
' information unshared and builds a fresh report instance on request. Every member uses the same
' filtered Try/Catch that logs through LogError and falls back to a default value.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared

''' <summary>
''' Uses the report.bmp bitmap resource located beside the ExportOptions type as the toolbox icon.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")> _
Public Class CachedCReportBrokerageClosedPositions
    Inherits System.ComponentModel.Component
    Implements ICachedReport

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The setters of all three properties are empty, so assigned values are ignored and the
    ''' getters keep returning their fixed values.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            Dim blnResult As Boolean
            Dim strNativeErrorInfo As String = String.Empty

            Try

                blnResult = True

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            Return blnResult

        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' False keeps database logon information with each report rather than sharing it.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Dim blnResult As Boolean
            Dim strNativeErrorInfo As String = String.Empty

            Try

                blnResult = False

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            Return blnResult

        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property


    ''' <summary>
    ''' Takes the library's default cache timeout constant instead of defining its own.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Dim objResult As TimeSpan
            Dim strNativeErrorInfo As String = String.Empty

            Try

                objResult = CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            Return objResult

        End Get
        Set(ByVal Value As TimeSpan)
        End Set
    End Property

    ''' <summary>
    ''' Creates a new report object on every call; nothing is reused between calls.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim objResult As ReportDocument
        Dim strNativeErrorInfo As String = String.Empty

        Try

            Dim rpt As New CReportBrokerageClosedPositions()
            ' Passing this component's Site lets the new report reach the same container services.
            rpt.Site = Site

            objResult = rpt

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

        End Try

        ' Returns Nothing if construction threw and the filter caught the exception.
        Return objResult

    End Function

    ''' <summary>
    ''' The request argument is never read.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        Dim strResult As String
        Dim strNativeErrorInfo As String = String.Empty

        Try

            ' Every call yields Nothing, whatever the request context.
            strResult = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

        End Try

        Return strResult

    End Function

End Class
