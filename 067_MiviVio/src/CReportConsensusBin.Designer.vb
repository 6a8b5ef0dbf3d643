Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError

Public Class CReportConsensusBin
    Inherits [CrystalDecisions].[CrystalReports].Engine.ReportClass

    Public Sub New()
        MyBase.New()
        Dim sERR As String = String.Empty
    End Sub

    Public Overrides Property ResourceName() As String
        Get
            Dim sERR As String = String.Empty

            Try
                ResourceName = "CReportConsensusBin.rpt"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    Public Overrides Property NewGenerator() As Boolean
        Get
            Dim sERR As String = String.Empty

            Try
                NewGenerator = True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    Public Overrides Property FullResourceName() As String
        Get
            Dim sERR As String = String.Empty

            Try
                FullResourceName = "OTReportingEngine2020.CReportConsensusBin.rpt"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
        Set(ByVal Value As String)
        End Set
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.ReportDefinition.Sections(0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.ReportDefinition.Sections(1)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.ReportDefinition.Sections(2)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.ReportDefinition.Sections(3)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.ReportDefinition.Sections(4)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_REPORT_TITLE() As CrystalDecisions.Shared.IParameterField
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_BIN() As CrystalDecisions.Shared.IParameterField
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(1)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_VARIABLE() As CrystalDecisions.Shared.IParameterField
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(2)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_CONDITION() As CrystalDecisions.Shared.IParameterField
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(3)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_SAMPLES() As CrystalDecisions.Shared.IParameterField
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(4)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_AVG_TARGET() As CrystalDecisions.Shared.IParameterField
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(5)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_MAX_TARGET() As CrystalDecisions.Shared.IParameterField
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(6)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_MIN_TARGET() As CrystalDecisions.Shared.IParameterField
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(7)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_UPPER_QUARTILE() As CrystalDecisions.Shared.IParameterField
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(8)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_LOWER_QUARTILE() As CrystalDecisions.Shared.IParameterField
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(9)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property

    <Browsable(False)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_ST_DEVIATION() As CrystalDecisions.Shared.IParameterField
        Get
            Dim sERR As String = String.Empty

            Try
                Return Me.DataDefinition.ParameterFields(10)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sERR)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR, False)
            End Try
        End Get
    End Property
End Class
