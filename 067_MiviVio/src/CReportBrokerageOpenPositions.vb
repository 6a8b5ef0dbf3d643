'==============================================================================================
'* Component		:	CReportBrokerageOpenPositions
'**********************************************************************************************
Option Strict Off
Option Explicit On
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports EldeLin
''' <summary>
''' Same accessors as the open orders report, but bound to the open positions .rpt and with no cache
''' wrapper in this file.
''' </summary>
Public Class CReportBrokerageOpenPositions
    Inherits ReportClass

    ''' <summary>
    ''' Fixed value, and assignment through the setter is discarded.
    ''' </summary>
    Public Overloads Overrides Property ResourceName() As String
        Get
            ' Handed to the exception filter, and whatever text it holds when the handler runs is
            ' appended to the logged stack trace; it stays empty unless the filter call puts text
            ' into it.
            Dim nativeInfo As String = String.Empty
            Try
                ' Assigning to the property's own name sets the value Get returns, and no Return
                ' statement is used, so a caught exception leaves the type's default in place.
                ResourceName = "CReportBrokerageOpenPositions.rpt"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                ' Reached only when FilterNativeException returns True, otherwise the exception
                ' propagates to the caller. When reached, the error is logged and the getter
                ' returns its type's default value.
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            'do nothing
        End Set
    End Property
    ''' <summary>
    ''' The getter reports True and, like ResourceName, the setter ignores any value given, so the
    ''' flag can't be switched off from outside this class.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' If a logged exception skipped this assignment, the getter would hand back False,
                ' the Boolean default.
                NewGenerator = True
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                ' Every getter in this class follows this filter-then-log pattern; the stack text
                ' is followed by a blank line and then a labelled block of the native details.
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            'do nothing
        End Set
    End Property
    ''' <summary>
    ''' The setter drops its value, so loading a different embedded layout means editing the string
    ''' below rather than assigning the property.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Has to equal the embedded resource name of CReportBrokerageOpenPositions.rpt, so
                ' keep it in step with ResourceName.
                FullResourceName = "OTReportingEngine2020.CReportBrokerageOpenPositions.rpt"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            'do nothing
        End Set
    End Property
    ''' <summary>
    ''' Browsable and serialization are turned off because the section comes from the loaded .rpt.
    ''' Indexes 0 to 4 assume at least five sections, in the order the report layout stores them.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            ' Each section accessor repeats this shape and differs only in the index it reads.
            Dim nativeInfo As String = String.Empty
            Try
                ' Reads the first entry of the section collection; if the collection is shorter
                ' than the index needed, the read fails and, when the filter accepts it, the
                ' property returns Nothing instead of a Section.
                Section1 = Me.ReportDefinition.Sections(0)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 1 is the second stored section, so each SectionN reads index N minus one.
                Section2 = Me.ReportDefinition.Sections(1)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                Section3 = Me.ReportDefinition.Sections(2)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 3 is the fourth stored section.
                Section4 = Me.ReportDefinition.Sections(3)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 4 is the highest section index used: a layout with only four sections
                ' makes this read fail while Section1 to Section4 still work.
                Section5 = Me.ReportDefinition.Sections(4)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Positional lookup: 0 is the title, 1 the broker and 2 the account name, the same order as
    ''' the open orders report. Changing the parameter order in the .rpt changes what these
    ''' properties return without raising an error.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Parameter_REPORT_TITLE() As CrystalDecisions.Shared.IParameterField
        Get
            ' A failure that is logged and swallowed shows up here as Nothing, so a caller that
            ' then sets values on the result would fail with a null reference.
            Dim nativeInfo As String = String.Empty
            Try
                ' Reads the first parameter field of the data definition by position only, and the
                ' field's name is never checked against REPORT_TITLE.
                Parameter_REPORT_TITLE = Me.DataDefinition.ParameterFields(0)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Parameter_Broker() As CrystalDecisions.Shared.IParameterField
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 1: if the first two parameters were swapped, this would return the title
                ' field, and code filling in the broker would write into the title instead.
                Parameter_Broker = Me.DataDefinition.ParameterFields(1)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> ReadOnly Property Parameter_Account_Name() As CrystalDecisions.Shared.IParameterField
        Get
            Dim nativeInfo As String = String.Empty
            Try
                ' Index 2 needs at least three parameter fields; with only two, the read fails
                ' and, if the filter accepts it, Nothing is returned after logging.
                Parameter_Account_Name = Me.DataDefinition.ParameterFields(2)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), nativeInfo)
                ' Like the other getters, this logs the managed stack trace joined with the native
                ' details and then falls through to End Get with nothing assigned.
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, False)
            End Try
        End Get
    End Property
End Class
