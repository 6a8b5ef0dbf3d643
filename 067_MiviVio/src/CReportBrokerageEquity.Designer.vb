Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel

''' <summary>
''' Defines the CReportBrokerageEquity.
''' Inherits From ReportClass
''' </summary>
Public Class CReportBrokerageEquity
    Inherits ReportClass

    Public Sub New()
        Dim _stFunName As String = String.Empty
    End Sub

    Public Overrides Property ResourceName() As String
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return "CReportBrokerageEquity.rpt"

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return True

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return "OTReportingEngine2020.CReportBrokerageEquity.rpt"

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return Me.ReportDefinition.Sections(0)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return Me.ReportDefinition.Sections(1)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return Me.ReportDefinition.Sections(2)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return Me.ReportDefinition.Sections(3)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return Me.ReportDefinition.Sections(4)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_BROKER_NAME() As CrystalDecisions.Shared.IParameterField
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(0)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_ACCOUNT_NAME() As CrystalDecisions.Shared.IParameterField
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(1)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_PERIODICITY() As CrystalDecisions.Shared.IParameterField
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(2)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_SYMBOL() As CrystalDecisions.Shared.IParameterField
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(3)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> Public ReadOnly Property Parameter_REPORT_TITLE() As CrystalDecisions.Shared.IParameterField
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(4)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
    End Property
End Class


<System.Drawing.ToolboxBitmap(GetType(ExportOptions), "report.bmp")> Public Class CachedCReportBrokerageEquity
    Inherits System.ComponentModel.Component
    Implements ICachedReport

    Public Sub New()
        Dim _stFunName As String = String.Empty
    End Sub

#Region " ICachedReport Methods "

    ' <summary>
    '  Specifies if the report can be cached.
    ' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Dim _stFunName As String = String.Empty
            Try
                Return True

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    ' <summary>
    '  Logon info is not shared: it must be passed for sub-reports at the subreport object level.
    ' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return False

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    ' <summary>
    ' Specifies the CachedReportTimeOut value
    ' </summary>
    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Dim _stFunName As String = String.Empty

            Try
                Return CachedReportConstants.DEFAULT_TIMEOUT

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
            End Try
        End Get
        Set(ByVal value As System.TimeSpan)
            ' Do nothing
        End Set
    End Property

    'CreateReport method
    '<summary>
    '  Create the instance of the Main Report wrapped with Cached report class
    '</summary>
    Public Overridable Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim _stFunName As String = String.Empty

        Try
            Dim oRpt As CReportBrokerageEquity = New CReportBrokerageEquity
            oRpt.Site = Me.Site

            Return oRpt

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
        End Try
    End Function

    ' <summary>
    '  Generate the Keystring for Output Caching.
    '  If nothing is returned or the CacheKeyString is set to null(Empty)
    '  the caching is disabled for this particular request.
    ' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim _stFunName As String = String.Empty

        Try
            Return Nothing

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), _stFunName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _stFunName, False)
        End Try
    End Function
#End Region
End Class
