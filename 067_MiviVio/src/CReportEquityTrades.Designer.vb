Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports EldeLin.modOTError
Imports System

Public Class CReportEquityTrades
    Inherits ReportClass
	
	Public Sub New()
        MyBase.New()
        Dim stack As String = String.Empty
    End Sub

    Public Overrides Property ResourceName() As String
        Get
            Dim stack As String = String.Empty
            Try
                Return "CReportEquityTrades.rpt"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Dim stack As String = String.Empty
            Try
                Return True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Dim stack As String = String.Empty
            Try
                Return "OTReportingEngine2020.CReportEquityTrades.rpt"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
		Get
            Dim stack As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
		End Get
	End Property
	
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
		Get
            Dim stack As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(1)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
		End Get
	End Property
	
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
		Get
            Dim stack As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(2)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
		End Get
	End Property
	
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
		Get
            Dim stack As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(3)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
		End Get
	End Property
	
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
		Get
            Dim stack As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(4)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
		End Get
	End Property
	
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
		Get
            Dim stack As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(5)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
		End Get
	End Property
	
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
		Get
            Dim stack As String = String.Empty
            Try
                Return Me.ReportDefinition.Sections(6)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
		End Get
	End Property
	
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_STRATEGY_NAME() As CrystalDecisions.Shared.IParameterField
        Get
            Dim stack As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
        End Get
    End Property
	
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_PROFILE_NAME() As CrystalDecisions.Shared.IParameterField
        Get
            Dim stack As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(1)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
        End Get
    End Property
	
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_PERIODICITY() As CrystalDecisions.Shared.IParameterField
        Get
            Dim stack As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(2)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
        End Get
    End Property
	
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_SYMBOL() As CrystalDecisions.Shared.IParameterField
        Get
            Dim stack As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(3)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
        End Get
    End Property
	
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_REPORT_TITLE() As CrystalDecisions.Shared.IParameterField
        Get
            Dim stack As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(4)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
        End Get
    End Property
	
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_TradeSource() As CrystalDecisions.Shared.IParameterField
        Get
            Dim stack As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(5)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
        End Get
    End Property
	
	<Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>  _
    Public ReadOnly Property Parameter_OpenPositions() As CrystalDecisions.Shared.IParameterField
        Get
            Dim stack As String = String.Empty
            Try
                Return Me.DataDefinition.ParameterFields(6)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), stack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & stack, False)
            End Try
        End Get
    End Property
	
End Class
