' Wraps an embedded Crystal Reports definition as a strongly typed ReportClass. It reports the
' resource names the report is loaded from and exposes its five sections and five parameter fields
' as read-only properties. Each getter assigns its value inside a Try whose Catch runs only when
' FilterNativeException, given the native exception pointers, returns True. A caught exception is
' logged with the managed stack plus the native details gathered in strNativeErrorInfo, and the
' getter then returns its type's default value. Sections and parameters are fetched by fixed
' zero-based position, so they depend on the layout stored in the .rpt and work only after the
' report definition has loaded.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports EldeLin.modOTError
''' <summary>
''' CachedCReportBrokerageClosedPositions.CreateReport builds instances of this class and copies its
''' own Site onto each one.
''' </summary>
Public Class CReportBrokerageClosedPositions
    Inherits ReportClass

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Gives the bare file name of the embedded report; the setter discards any value, so the name
    ''' is fixed for the class.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Dim strResult As String
            Dim strNativeErrorInfo As String = String.Empty

            ' A literal assignment cannot fail, but the getter keeps the same filtered
            ' catch-and-log shape as every other getter here.
            Try

                strResult = "CReportBrokerageClosedPositions.rpt"

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                ' Reached only when the filter returned True; any other exception propagates to
                ' the caller without being logged here. After logging, execution falls through to
                ' the Return with strResult never assigned.
                LogError(Ex, Err.Number, Err.Description, Ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            ' If the Catch ran, strResult is still Nothing, so callers must tolerate a missing
            ' name.
            Return strResult

        End Get
        Set(ByVal Value As String)

            'do nothing

        End Set

    End Property
    ''' <summary>
    ''' Always returns True; the setter ignores writes, so the flag cannot be switched off per
    ''' instance.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Dim blnResult As Boolean
            Dim strNativeErrorInfo As String = String.Empty

            Try

                blnResult = True

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(Ex, Err.Number, Err.Description, Ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            Return blnResult

        End Get
        Set(ByVal Value As Boolean)

            'do nothing

        End Set

    End Property
    ''' <summary>
    ''' The same file name as ResourceName behind a namespace prefix; both literals must change
    ''' together if the .rpt is renamed or moved.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Dim strResult As String
            Dim strNativeErrorInfo As String = String.Empty

            Try

                strResult = "OTReportingEngine2020.CReportBrokerageClosedPositions.rpt"

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(Ex, Err.Number, Err.Description, Ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            Return strResult

        End Get
        Set(ByVal Value As String)

            'do nothing

        End Set

    End Property
    ''' <summary>
    ''' The attributes hide the property from designer property grids and stop designer
    ''' serialization, because its value is read live from the loaded report definition rather than
    ''' stored.
    ''' </summary>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim objResult As CrystalDecisions.CrystalReports.Engine.Section
            Dim strNativeErrorInfo As String = String.Empty

            Try

                ' Section1 through Section5 map to indices 0 through 4. Adding, removing or
                ' reordering sections in the .rpt changes which section each property returns, and
                ' an index past the last section throws inside this Try.
                objResult = Me.ReportDefinition.Sections(0)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(Ex, Err.Number, Err.Description, Ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            ' On a caught failure objResult is still Nothing, so the caller receives Nothing
            ' instead of an exception.
            Return objResult

        End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim objResult As CrystalDecisions.CrystalReports.Engine.Section
            Dim strNativeErrorInfo As String = String.Empty

            Try

                ' Section2 reads index 1, one less than its property number, like every section
                ' property.
                objResult = Me.ReportDefinition.Sections(1)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(Ex, Err.Number, Err.Description, Ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            Return objResult

        End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim objResult As CrystalDecisions.CrystalReports.Engine.Section
            Dim strNativeErrorInfo As String = String.Empty

            Try

                objResult = Me.ReportDefinition.Sections(2)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(Ex, Err.Number, Err.Description, Ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            Return objResult

        End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim objResult As CrystalDecisions.CrystalReports.Engine.Section
            Dim strNativeErrorInfo As String = String.Empty

            Try

                objResult = Me.ReportDefinition.Sections(3)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(Ex, Err.Number, Err.Description, Ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            Return objResult

        End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim objResult As CrystalDecisions.CrystalReports.Engine.Section
            Dim strNativeErrorInfo As String = String.Empty

            Try

                objResult = Me.ReportDefinition.Sections(4)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(Ex, Err.Number, Err.Description, Ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            Return objResult

        End Get
    End Property

    ''' <summary>
    ''' Parameter properties are bound to positions in DataDefinition.ParameterFields, not to names:
    ''' REPORT_TITLE is 0, Broker 1, Account_Name 2, Begin_Date 3 and End_Date 4.
    ''' </summary>
    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_REPORT_TITLE() As IParameterField
        Get
            Dim objResult As IParameterField
            Dim strNativeErrorInfo As String = String.Empty

            Try

                ' If the report's parameters are reordered, this returns whichever field now sits
                ' at index 0, with no check that its name matches the property.
                objResult = Me.DataDefinition.ParameterFields(0)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(Ex, Err.Number, Err.Description, Ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            Return objResult

        End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Broker() As IParameterField
        Get
            Dim objResult As IParameterField
            Dim strNativeErrorInfo As String = String.Empty

            Try

                ' The Broker field is taken from index 1, so it depends on REPORT_TITLE staying
                ' first in the parameter list.
                objResult = Me.DataDefinition.ParameterFields(1)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(Ex, Err.Number, Err.Description, Ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            Return objResult

        End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Account_Name() As IParameterField
        Get
            Dim objResult As IParameterField
            Dim strNativeErrorInfo As String = String.Empty

            Try

                objResult = Me.DataDefinition.ParameterFields(2)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(Ex, Err.Number, Err.Description, Ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            Return objResult

        End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_Begin_Date() As IParameterField
        Get
            Dim objResult As IParameterField
            Dim strNativeErrorInfo As String = String.Empty

            Try

                objResult = Me.DataDefinition.ParameterFields(3)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(Ex, Err.Number, Err.Description, Ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            Return objResult

        End Get
    End Property

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Parameter_End_Date() As IParameterField
        Get
            Dim objResult As IParameterField
            Dim strNativeErrorInfo As String = String.Empty

            Try

                ' Index 4 is the highest position used; a report with fewer than five parameter
                ' fields throws here and, if the filter accepts the exception, this yields
                ' Nothing.
                objResult = Me.DataDefinition.ParameterFields(4)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), strNativeErrorInfo)

                LogError(Ex, Err.Number, Err.Description, Ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & strNativeErrorInfo, False)

            End Try

            ' As with every getter in this class, an exception the filter rejected never reaches
            ' this line.
            Return objResult

        End Get
    End Property

End Class
