'==============================================================================================
'* Component		:	CReportBrokerageOpenOrders
'**********************************************************************************************
Option Strict Off
Option Explicit On
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports EldeLin
''' <summary>
''' Ties an embedded Crystal Reports layout for brokerage open orders to a typed report class, and
''' pairs it with a component that supplies instances of that report to Crystal's report caching.
''' The report class names its embedded .rpt resource and exposes five sections and three parameter
''' fields by fixed position, so callers reach them through properties rather than lookups. The
''' cached wrapper's CreateReport builds a fresh report and passes on the wrapper's own Site, while
''' its other members return a fixed caching policy. Every getter and both functions catch only
''' exceptions that modOTError.FilterNativeException accepts, log them with native detail, and then
''' return the member's default value.
''' </summary>
Public Class CReportBrokerageOpenOrders
    Inherits ReportClass

    ''' <summary>
    ''' The setter discards any value, so the name is constant. If the assignment below raised an
    ''' exception that the filter accepts, the getter would log it and return Nothing, because the
    ''' implicit return value is never set.
    ''' </summary>
    Public Overloads Overrides Property ResourceName() As String
        Get
            ' nativeInfo is handed to the exception filter, which runs before the stack unwinds.
            ' Whatever text it holds afterwards is appended to the logged stack trace under a
            ' separate heading.
            Dim nativeInfo As String = String.Empty
            Try
                ResourceName = "CReportBrokerageOpenOrders.rpt"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                ' The exception is not rethrown after logging, so control falls out of the getter
                ' and the caller receives the default result instead of an error. Exceptions the
                ' filter rejects are not caught here at all and propagate normally.
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            'do nothing
        End Set
    End Property
    ''' <summary>
    ''' True is reported regardless of any assignment, since the setter is empty. A caught exception
    ''' would make the getter return False, the Boolean default.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Dim nativeInfo As String = String.Empty
            Try
                NewGenerator = True
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            'do nothing
        End Set
    End Property
    ''' <summary>
    ''' The full name is the .rpt file name prefixed with a root namespace, which is how embedded
    ''' resources are named in an assembly. If the layout file is renamed or moved, this string and
    ''' ResourceName need the same change.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Dim nativeInfo As String = String.Empty
            Try
                FullResourceName = "OTReportingEngine2020.CReportBrokerageOpenOrders.rpt"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            'do nothing
        End Set
    End Property
    ''' <summary>
    ''' Browsable(False) hides the property from the designer's property grid, and Hidden keeps the
    ''' designer from writing it into generated code. Sections are fetched by index, not by name:
    ''' Section1 is index 0 and each later property adds one.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Any exception from this lookup that the filter accepts is logged, and Nothing is
                ' returned, so callers should not assume a non-null section.
                Section1 = Me.ReportDefinition.Sections(0)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Section2 = Me.ReportDefinition.Sections(1)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Section3 = Me.ReportDefinition.Sections(2)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Section4 = Me.ReportDefinition.Sections(3)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Section5 reads index 4, the highest section index used here, so the layout is expected to
    ''' have at least five sections in this order.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Section5 = Me.ReportDefinition.Sections(4)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Parameter fields are positional as well: REPORT_TITLE reads field 0, Broker field 1 and
    ''' Account_Name field 2. Reordering parameters in the .rpt silently changes which field each
    ''' property returns, with no error raised.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Parameter_REPORT_TITLE() As CrystalDecisions.Shared.IParameterField
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Parameter_REPORT_TITLE = Me.DataDefinition.ParameterFields(0)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Parameter_Broker() As CrystalDecisions.Shared.IParameterField
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 1 must stay the broker parameter; renaming this property does not change
                ' which field is read.
                Parameter_Broker = Me.DataDefinition.ParameterFields(1)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Parameter_Account_Name() As CrystalDecisions.Shared.IParameterField
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Account_Name is the last mapped parameter, at index 2.
                Parameter_Account_Name = Me.DataDefinition.ParameterFields(2)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
End Class

''' <summary>
''' The ToolboxBitmap attribute takes its icon from the resource named report.bmp in the assembly
''' that defines ExportOptions. Inheriting Component gives this class the Site that CreateReport
''' hands to each report it builds.
''' </summary>
<System.Drawing.ToolboxBitmap(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")> Public Class CachedCReportBrokerageOpenOrders
    Inherits System.ComponentModel.Component
    Implements CrystalDecisions.ReportSource.ICachedReport

    ''' <summary>
    ''' The value tells the cache that reports from this source may be cached. As with the other
    ''' policy properties, it is fixed and assignments are ignored.
    ''' </summary>
    Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
        Get
            Dim nativeInfo As String = String.Empty
            Try
                IsCacheable = True
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            'do nothing
        End Set
    End Property
    ''' <summary>
    ''' Returning False declines sharing of database logon information between cached report
    ''' instances; the empty setter keeps it that way.
    ''' </summary>
    Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ShareDBLogonInfo = False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            'do nothing
        End Set
    End Property
    ''' <summary>
    ''' The library's default timeout constant is used unchanged. If an exception were caught here,
    ''' the result would be TimeSpan.Zero, the default for the type.
    ''' </summary>
    Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
        Get
            Dim nativeInfo As String = String.Empty
            Try
                CacheTimeOut = CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As TimeSpan)
            'do nothing
        End Set
    End Property
    ''' <summary>
    ''' Each call constructs a new report object instead of reusing a held one, so every caller gets
    ''' a distinct instance.
    ''' </summary>
    Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
        Dim nativeInfo As String = String.Empty
        Try
            Dim rpt As CReportBrokerageOpenOrders
            rpt = New CReportBrokerageOpenOrders
            ' Copying Site places the report in the same container as this component; if this
            ' component is not sited, the report's Site is Nothing too.
            rpt.Site = Site
            ' The result is assigned only after construction and siting succeed, so any exception
            ' the filter catches before this point leaves the function returning Nothing.
            CreateReport = rpt
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Returning Nothing leaves the cache key to the library's own scheme, as the comment inside
    ''' explains. A caught exception gives the same Nothing result, so failure and the normal path
    ''' look the same to the caller.
    ''' </summary>
    Overridable Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
        Dim nativeInfo As String = String.Empty
        Try
            '/ The key used for caching will be the ReportSource property(which defaults to the report file name)
            '/ plus the formula string.
            '/ if you wish to customize this further (for example, add something referencing a session variable
            '/ you should write your own implementation here.

            GetCustomizedCacheKey = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
            ' Logging here follows the same pattern as the property getters, with native details
            ' appended to the stack trace.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
        End Try
    End Function
End Class
