' Typed Crystal Reports class for the embedded CReportConsensus layout. The base class loads the
' layout from the resource names returned below, and read-only properties give positional access
' to five sections and one parameter field. Each getter uses the same logging exception filter as
' the other report class, so a failed lookup is logged and the getter yields Nothing. No cached
' factory is declared alongside this report.
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports CrystalDecisions.Shared
Imports CrystalDecisions.Windows.Forms
Imports EldeLin

Public Class CReportConsensus
    Inherits ReportClass

    Public Sub New()
        Dim _errorLoc As String = String.Empty
    End Sub


    ''' <summary>
    ''' The setter is empty, so the layout name cannot be redirected at run time; the getter always
    ''' answers with this file name.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Dim _errorLoc As String = String.Empty

            ' The exception filter runs before unwinding, so native exception pointers are still
            ' available to it; a False result lets the exception propagate to the caller.
            Try

                Return "CReportConsensus.rpt"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                ' With no Return after logging, the getter ends and yields Nothing for the String.
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
            End Try

        End Get
        Set(ByVal value As String)
        End Set
    End Property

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
    ''' Must equal the embedded resource's full name, made of namespace, class name and extension. A
    ''' mismatch prevents the base class from loading the layout.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Dim _errorLoc As String = String.Empty
            Try

                Return "WelteVia2020.CReportConsensus.rpt"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
            End Try

        End Get
        Set(ByVal value As String)
        End Set
    End Property


    ''' <summary>
    ''' Section1 to Section5 read Sections indexes 0 to 4 on every call, so they track whatever
    ''' section order is stored in the .rpt file.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Section1() As Section
        Get
            Dim _errorLoc As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(0)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), _errorLoc)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _errorLoc, False)
                ' Explicit Nothing after logging; callers should test for it before using the
                ' section.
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
    ''' The only parameter exposed here, read from ParameterFields index 0. If parameters are
    ''' inserted ahead of it in the layout, this property returns a different field while keeping
    ''' its name.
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


End Class
