Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports EldeLin

Public Class CReportEquitySubreport
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Sub New()
        MyBase.New
    End Sub


    Public Overloads Overrides Property ResourceName() As String
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ResourceName = "CReportEquitySubreport.rpt"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Overloads Overrides Property NewGenerator() As Boolean
        Get
            Dim nativeInfo As String = String.Empty
            Try
                NewGenerator = True
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Boolean)
            ' Do nothing
        End Set
    End Property

    Public Overloads Overrides Property FullResourceName() As String
        Get
            Dim nativeInfo As String = String.Empty
            Try
                FullResourceName = "OTReportingEngine2020.CReportEquitySubreport.rpt"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property


    <Browsable(False), DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Section1 = Me.ReportDefinition.Sections(0)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Section2 = Me.ReportDefinition.Sections(1)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupHeaderSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                GroupHeaderSection1 = Me.ReportDefinition.Sections(2)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Section3 = Me.ReportDefinition.Sections(3)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property GroupFooterSection1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                GroupFooterSection1 = Me.ReportDefinition.Sections(4)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Section4 = Me.ReportDefinition.Sections(5)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

    <Browsable(False), DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Section5 = Me.ReportDefinition.Sections(6)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property

End Class
