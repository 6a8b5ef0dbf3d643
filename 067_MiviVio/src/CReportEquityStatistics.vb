' Exposes a Crystal Reports report definition as a strongly typed class, so callers can reach its
' sections and parameter fields through named properties instead of raw indexes. The resource-name
' properties return fixed strings and ignore assignment. Every section and parameter property
' reads one fixed position from ReportDefinition.Sections or DataDefinition.ParameterFields, so
' the property order must match the order inside the report. Each getter wraps its body in the
' same Try block. An exception is caught only when EldeLin.modOTError.FilterNativeException
' accepts it, and it is then logged through LogError.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

''' <summary>
''' Inherits ReportClass so the Crystal engine supplies loading, the report definition and the data
''' definition; this class only adds fixed names and position-based accessors over them.
''' </summary>
Public Class CReportEquityStatistics
    Inherits ReportClass

    ''' <summary>
    ''' Only runs the base ReportClass constructor; the report content itself is reached later
    ''' through the resource-name properties.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Dim sNativeExceptionInfo As String = String.Empty
    End Sub

    ''' <summary>
    ''' Getter always yields the bare resource file name, and the empty setter discards any assigned
    ''' value, so the name cannot be changed at run time.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            ' In every getter of this class, FilterNativeException runs inside the When clause,
            ' which is evaluated before the stack unwinds, so Marshal.GetExceptionPointers still
            ' describes the live exception; if the filter returns False, the exception passes to
            ' the caller untouched.
            Try
                ResourceName = "CReportEquityStatistics.rpt"
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                ' Err.Number and Err.Description reflect ex once the Catch is entered; the message
                ' is the managed stack trace, a blank line, a header, then whatever
                ' sNativeExceptionInfo holds after the filter ran (it starts empty). After
                ' logging, the getter returns its unassigned default rather than rethrowing.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get

        Set(ByVal Value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Getter always reports True and the setter ignores its argument, so this flag stays fixed for
    ''' every instance.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                NewGenerator = True
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get

        Set(ByVal Value As Boolean)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Namespace-qualified form of ResourceName; like ResourceName, it is fixed, and assignments
    ''' are silently dropped.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' The value is ResourceName prefixed with "OTReportingEngine2020.", so a change to
                ' either string must be made in both properties to keep them consistent.
                FullResourceName = "OTReportingEngine2020.CReportEquityStatistics.rpt"
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get

        Set(ByVal Value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) hides the property from property grids, and Hidden stops designers from
    ''' writing it into generated code, because its value always comes from the loaded report and is
    ''' never set.
    ''' </summary>
    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Section1 through Section5 map to positions 0 through 4 in report order, not to
                ' section names; if the report has fewer sections, the indexer throws, and a
                ' logged failure leaves the property returning Nothing.
                Section1 = Me.ReportDefinition.Sections(0)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 1, the second section in the report's order; callers must handle
                ' Nothing when the filter logs an exception here.
                Section2 = Me.ReportDefinition.Sections(1)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 2; inserting or removing a section in the report shifts which section
                ' this and the later section properties return.
                Section3 = Me.ReportDefinition.Sections(2)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 3, one less than the number in the property name, as with every section
                ' property.
                Section4 = Me.ReportDefinition.Sections(3)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 4, the highest section index this class reads; any later sections of
                ' the report are reachable only through ReportDefinition.Sections directly.
                Section5 = Me.ReportDefinition.Sections(4)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The parameter properties all read DataDefinition.ParameterFields by position only; the
    ''' parameter names are never checked, so reordering parameters in the report silently changes
    ''' what each property returns.
    ''' </summary>
    <Browsable(False), _
DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_STRATEGY_NAME() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 0; a logged failure here returns Nothing, so code that sets values
                ' through this property should check for it first.
                Parameter_STRATEGY_NAME = Me.DataDefinition.ParameterFields(0)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_PROFILE_NAME() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 1, directly after the strategy parameter.
                Parameter_PROFILE_NAME = Me.DataDefinition.ParameterFields(1)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_PERIODICITY() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 2 in the parameter list.
                Parameter_PERIODICITY = Me.DataDefinition.ParameterFields(2)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_SYMBOL() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 3 in the parameter list.
                Parameter_SYMBOL = Me.DataDefinition.ParameterFields(3)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
    DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_REPORT_TITLE() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 4, the last of the five named parameters that come before the numbered
                ' Method series.
                Parameter_REPORT_TITLE = Me.DataDefinition.ParameterFields(4)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Method1() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Method1 sits at position 5, not 1, because five parameters occupy 0 to 4; for
                ' Method1 to Method7, the position is the method number plus 4.
                Parameter_Method1 = Me.DataDefinition.ParameterFields(5)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Method2() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 6, that is 2 plus 4.
                Parameter_Method2 = Me.DataDefinition.ParameterFields(6)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Method3() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 7, that is 3 plus 4.
                Parameter_Method3 = Me.DataDefinition.ParameterFields(7)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Method4() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 8, that is 4 plus 4.
                Parameter_Method4 = Me.DataDefinition.ParameterFields(8)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Method5() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 9, that is 5 plus 4.
                Parameter_Method5 = Me.DataDefinition.ParameterFields(9)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Method6() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 10, that is 6 plus 4.
                Parameter_Method6 = Me.DataDefinition.ParameterFields(10)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Method7() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 11, that is 7 plus 4, the last Method entry before TradeSource breaks
                ' the series.
                Parameter_Method7 = Me.DataDefinition.ParameterFields(11)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
      DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_TradeSource() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' TradeSource takes position 12 between Method7 at 11 and Method8 at 13, so from
                ' Method8 on the offset grows from 4 to 5.
                Parameter_TradeSource = Me.DataDefinition.ParameterFields(12)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
 DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Method8() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 13, that is 8 plus 5, because TradeSource sits in between.
                Parameter_Method8 = Me.DataDefinition.ParameterFields(13)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Method9() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 14, that is 9 plus 5.
                Parameter_Method9 = Me.DataDefinition.ParameterFields(14)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Method10() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 15, that is 10 plus 5.
                Parameter_Method10 = Me.DataDefinition.ParameterFields(15)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), _
DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Method11() As CrystalDecisions.[Shared].IParameterField
        Get
            Dim sNativeExceptionInfo As String = String.Empty
            Try
                ' Position 16, that is 11 plus 5, the highest index read here; a report with 16 or
                ' fewer parameter fields makes this getter throw and, once logged, return Nothing.
                Parameter_Method11 = Me.DataDefinition.ParameterFields(16)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
            End Try
        End Get
    End Property

End Class
