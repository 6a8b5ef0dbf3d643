' Exposes a Crystal Reports report class whose fixed resource names tell the ReportClass base
' which embedded .rpt to load, and whose typed properties return that definition's five sections
' and two parameter fields by position. Every getter uses the same Try whose When filter passes
' the native exception pointers to FilterNativeException before LogError records the managed stack
' together with the native details. All three setters discard their value, so the names and the
' flag always read back as the literals below.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Instances are built by CachedCReportBrokerageAccounts.CreateReport, which copies its Site onto
''' each new report.
''' </summary>
Public Class CReportBrokerageAccounts
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    ''' <summary>
    ''' Gives the bare file name of the report definition, without any namespace prefix.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Dim sEMsg As String = String.Empty
            ' The Catch runs only when FilterNativeException returns True for the current
            ' exception pointers; if it returns False, the exception propagates unlogged. sEMsg
            ' starts empty and holds whatever FilterNativeException leaves in it. A caught
            ' exception leaves the getter without a Return, so the caller gets Nothing.
            Try
                Return "CReportBrokerageAccounts.rpt"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
                ' The log text is the managed stack trace, a blank line, a NATIVE EXCEPTION
                ' INFO/STACK header, then sEMsg. Err.Number and Err.Description come from the VB
                ' Err object, which the Catch fills from ex.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
            End Try
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Always reports True, and assignments are ignored.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Dim sEMsg As String = String.Empty
            Try
                Return True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Differs from ResourceName only by the namespace prefix, so renaming the .rpt means both
    ''' literals have to change together to keep pointing at the same embedded resource.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Dim sEMsg As String = String.Empty
            Try
                Return "OTReportingEngine2020.CReportBrokerageAccounts.rpt"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
            End Try
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property


    ''' <summary>
    ''' Hides the section from the property grid and keeps the designer from writing it into
    ''' generated code; the same pair of attributes is on every section and parameter property.
    ''' </summary>
    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sEMsg As String = String.Empty
            Try
                ' Sections are looked up by zero-based position, so Section1 to Section5 map to
                ' indexes 0 to 4 in the order the definition lists them. An index past the last
                ' section throws inside the collection, and that exception goes through the same
                ' filter.
                Return Me.ReportDefinition.Sections(0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sEMsg As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(1)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sEMsg As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(2)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sEMsg As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(3)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sEMsg As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(4)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_REPORT_TITLE() As CrystalDecisions.Shared.IParameterField
        Get
            Dim sEMsg As String = String.Empty
            Try
                ' Parameters are positional too: index 0 is taken as REPORT_TITLE and index 1 as
                ' Broker. Reordering the parameters in the .rpt would swap what these two
                ' properties return without raising any error.
                Return Me.DataDefinition.ParameterFields(0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Broker() As CrystalDecisions.Shared.IParameterField
        Get
            Dim sEMsg As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(1)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sEMsg)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sEMsg, False)
            End Try
        End Get
    End Property
End Class
