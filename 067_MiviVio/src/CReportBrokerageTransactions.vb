' Wraps an embedded Crystal Reports layout in a typed report class and pairs it with a cacheable
' factory component. The report class tells the ReportClass base which embedded .rpt resource to
' load. It then exposes five report sections and five parameter fields by fixed position in the
' loaded definition. The cached component implements ICachedReport, so a report source can read
' its caching policy and call CreateReport for a fresh report instance sited like the component
' itself. Every getter routes exceptions through the same filtered catch that logs through
' modOTError; when the filter declines, the exception continues on to the caller.
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Windows.Forms
Imports EldeLin

''' <summary>
''' Typed report. The base class loads its layout from the resource names returned below, and the
''' Section and Parameter properties are thin positional views over ReportDefinition and
''' DataDefinition.
''' </summary>
Public Class CReportBrokerageTransactions
    Inherits ReportClass

    Public Sub New()
        Dim _errorLoc As String = String.Empty
    End Sub


    ''' <summary>
    ''' Short resource name of the embedded layout. The setter body is empty, so assigning a
    ''' different name has no effect and this getter keeps returning the same fixed string.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Dim _errorLoc As String = String.Empty

            ' The When filter runs before the stack unwinds, which is why
            ' Marshal.GetExceptionPointers can still reach the native exception record there.
            ' _errorLoc is handed to the filter and later appended to the logged stack text. If
            ' the filter returns False, the exception is not caught here.
            Try

                Return "CReportBrokerageTransactions.rpt"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                ' LogError receives the VB Err number and description, which the runtime fills
                ' from the caught exception, plus the managed stack and the native info; the final
                ' False is passed as is. No Return follows, so after logging the getter reaches
                ' End Get and yields Nothing for this String.
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
            End Try

        End Get
        Set(ByVal value As String)
        End Set
    End Property

    ''' <summary>
    ''' Always True; the setter discards its value, like the other overridden properties here.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Dim _errorLoc As String = String.Empty

            Try

                Return True
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
            End Try

        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' Fully qualified name of the embedded resource: root namespace, then class name, then the
    ''' .rpt extension. It must match how the layout file is embedded in the assembly, or the base
    ''' class cannot locate it.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Dim _errorLoc As String = String.Empty
            Try

                Return "WelteVia2020.CReportBrokerageTransactions.rpt"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
            End Try

        End Get
        Set(ByVal value As String)
        End Set
    End Property


    ''' <summary>
    ''' Sections are looked up by index on every call, so Section1 to Section5 map to positions 0 to
    ''' 4 in the layout's section order. Adding or reordering sections in the .rpt shifts what each
    ''' property returns, even though the property names stay the same.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Section1() As Section
        Get
            Dim _errorLoc As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(0)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
                ' Unlike the resource-name getters, the section and parameter getters return
                ' Nothing explicitly after logging. Callers must therefore allow for a Nothing
                ' section whenever the lookup threw and the filter accepted the exception.
                Return Nothing
            End Try

        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Section2() As Section
        Get
            Dim _errorLoc As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(1)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
                Return Nothing
            End Try

        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Section3() As Section
        Get
            Dim _errorLoc As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(2)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
                Return Nothing
            End Try

        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Section4() As Section
        Get
            Dim _errorLoc As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(3)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
                Return Nothing
            End Try

        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Section5() As Section
        Get
            Dim _errorLoc As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(4)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
                Return Nothing
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Parameter properties follow the same positional rule. ParameterFields indexes 0 to 4 must
    ''' match the order of the five parameters in the layout, so REPORT_TITLE is slot 0 and End_Date
    ''' is slot 4.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_REPORT_TITLE() As IParameterField
        Get
            Dim _errorLoc As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(0)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
                Return Nothing
            End Try

        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_Broker() As IParameterField
        Get
            Dim _errorLoc As String = String.Empty
            Try
                ' Index 1. Renaming the parameter inside the layout does not change which field
                ' this returns; only its position does.
                Return Me.DataDefinition.ParameterFields(1)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
                Return Nothing
            End Try

        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_Account_Name() As IParameterField
        Get
            Dim _errorLoc As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(2)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
                Return Nothing
            End Try

        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_Begin_Date() As IParameterField
        Get
            Dim _errorLoc As String = String.Empty
            Try
                ' Begin_Date and End_Date are separate fields at slots 3 and 4. This class assigns
                ' no values to them and does not check their relative order.
                Return Me.DataDefinition.ParameterFields(3)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
                Return Nothing
            End Try

        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Parameter_End_Date() As IParameterField
        Get
            Dim _errorLoc As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(4)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
                Return Nothing
            End Try

        End Get
    End Property

End Class


''' <summary>
''' Factory component for designers and report sources. Its toolbox icon is loaded from a resource
''' named report.bmp in the assembly that defines ExportOptions.
''' </summary>
<ToolboxBitmap(GetType(ExportOptions), "report.bmp")>
Public Class CachedCReportBrokerageTransactions
    Inherits Component
    Implements ICachedReport


    ''' <summary>
    ''' No instance state is kept; every policy property below returns a constant, and CreateReport
    ''' builds a new report each time.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim _errorLoc As String = String.Empty
    End Sub


    ''' <summary>
    ''' Marks reports from this factory as cacheable. The setter is empty, so only a derived class
    ''' overriding this property can change the answer.
    ''' </summary>
    Public Overridable Property IsCacheable() As Boolean Implements ICachedReport.IsCacheable
        Get
            Dim _errorLoc As String = String.Empty
            Try

                Return True
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property


    ''' <summary>
    ''' Returns False for the shared database logon setting; as with the other properties, the
    ''' setter discards any assigned value.
    ''' </summary>
    Public Overridable Property ShareDBLogonInfo() As Boolean Implements ICachedReport.ShareDBLogonInfo
        Get
            Dim _errorLoc As String = String.Empty
            Try

                Return False
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)

            End Try
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property


    ''' <summary>
    ''' Takes its timeout from CachedReportConstants.DEFAULT_TIMEOUT rather than defining one of its
    ''' own. If the catch below logs, the getter falls through and returns the default TimeSpan,
    ''' which is zero.
    ''' </summary>
    Public Overridable Property CacheTimeOut() As System.TimeSpan Implements ICachedReport.CacheTimeOut
        Get
            Dim _errorLoc As String = String.Empty
            Try

                Return CachedReportConstants.DEFAULT_TIMEOUT
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)

            End Try
        End Get
        Set(ByVal value As System.TimeSpan)
        End Set
    End Property

    ''' <summary>
    ''' Constructs a new CReportBrokerageTransactions on each call and copies this component's Site
    ''' onto it, so the report shares the same container and its services. After a logged exception
    ''' the function falls through and returns Nothing.
    ''' </summary>
    Public Overridable Function CreateReport() As ReportDocument Implements ICachedReport.CreateReport
        Dim _errorLoc As String = String.Empty
        Try

            Dim _report As New CReportBrokerageTransactions

            _report.Site = Me.Site
            Return _report
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)

        End Try

    End Function


    ''' <summary>
    ''' Returns Nothing for every request. The request argument is never read, so no
    ''' request-specific cache key is produced here.
    ''' </summary>
    Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements ICachedReport.GetCustomizedCacheKey
        Dim _errorLoc As String = String.Empty
        Try

            Dim key As String
            key = Nothing

            Return key
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)

        End Try


    End Function

End Class
