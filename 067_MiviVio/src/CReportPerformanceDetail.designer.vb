Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports EldeLin

Public Class CReportPerformanceDetail
    Inherits ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

#Region "Report Resource Expert Properties and Methods"

    ' This region is managed by Crystal Reports Developer.  Any changes made in this region may be lost
    ' if CRD regenerates the source.

    Public Overrides Property ResourceName() As String
        Get
            Dim i As String = String.Empty
            Try
                Return "CReportPerformanceDetail.rpt"
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Dim i As String = String.Empty
            Try
                Return True
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Dim i As String = String.Empty
            Try
                Return "OTReportingEngine2020.CReportPerformanceDetail.rpt"
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' Do nothing
        End Set
    End Property

#End Region

#Region "Section Expert Displaying Logic"

    ' This region is managed by Crystal Reports Developer.  Any changes made in this region may be lost
    ' if CRD regenerates the source.

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section1() As Section
        Get
            Dim i As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(0)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section2() As Section
        Get
            Dim i As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(1)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section3() As Section
        Get
            Dim i As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(2)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section7() As Section
        Get
            Dim i As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(3)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section9() As Section
        Get
            Dim i As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(4)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section12() As Section
        Get
            Dim i As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(5)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section13() As Section
        Get
            Dim i As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(6)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section14() As Section
        Get
            Dim i As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(7)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section15() As Section
        Get
            Dim i As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(8)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section4() As Section
        Get
            Dim i As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(9)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section5() As Section
        Get
            Dim i As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(10)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

#End Region

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_REPORT_TITLE() As IParameterField
        Get
            Dim i As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(0)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_PROFILE_NAME() As IParameterField
        Get
            Dim i As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(1)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_PERIODICITY() As IParameterField
        Get
            Dim i As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(2)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_STRATEGY_NAME() As IParameterField
        Get
            Dim i As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(3)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_SYMBOL() As IParameterField
        Get
            Dim i As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(4)
            Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
                modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
            End Try
        End Get
    End Property

End Class
