Imports EldeLin
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Runtime.InteropServices

'''<summary>
'''Summary description for CReportGARuleSummary.
'''</summary>
Public Class CReportGARuleSummary
    Inherits ReportClass

    ''' <summary>
    ''' No layout is loaded here; the ReportClass base relies on the overridden resource-name
    ''' properties below to find the embedded report.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Fixed file name of the embedded layout; the setter discards whatever is assigned, so the
    ''' name cannot be redirected at run time.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Dim nativeInfo As String = String.Empty
            ' The exception filter runs before the Catch body, so whatever nativeInfo holds by
            ' then is appended after the managed stack trace in the log entry.
            Try
                Return "CReportGARuleSummary.rpt"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' Dont do nothing
        End Set
    End Property

    ''' <summary>
    ''' Hard-wired to True; as with the resource names, assignments have no effect.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Return True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Dont do nothing
        End Set
    End Property

    ''' <summary>
    ''' Namespace-qualified resource name, which has to match the manifest name of the embedded .rpt
    ''' in the built assembly or the layout cannot be found.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Return "OTReportingEngine2020.CReportGARuleSummary.rpt"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' Do nothing.
        End Set
    End Property


    ''' <summary>
    ''' Browsable(False) and Hidden keep these accessors out of the property grid and out of
    ''' designer-generated code, since they only mirror the loaded definition; Sections(0) is the
    ''' first section in the report's stored order.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Second section by position: renaming a section in the .rpt does not affect this, but
    ''' inserting or removing an earlier one shifts what it returns.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(1)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Third section by stored position, with the same dependence on section order as the others.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(2)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Fourth section, index 3 in the definition's section list.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(3)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Fifth section, index 4; a layout with fewer sections cannot satisfy this index.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(4)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the parameter at index 0, so the report has to declare the title parameter first for
    ''' this name to be accurate.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_REPORT_TITLE() As CrystalDecisions.Shared.IParameterField
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Index 1, the second declared parameter; swapping the parameter order in the .rpt would make
    ''' this return the title and Parameter_REPORT_TITLE return the rule number.
    ''' </summary>
    <Browsable(False), _
     DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_RULE_NUMBER() As CrystalDecisions.Shared.IParameterField
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(1)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

End Class
