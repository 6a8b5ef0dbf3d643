' Declares a Crystal Reports ReportClass whose getters report the embedded report file by a short
' and by a qualified name, and give typed access to the first five sections of the loaded report
' definition. Every getter wraps its work in the same Try block, with an exception filter that
' calls modOTError.FilterNativeException while the exception is still live. Only when that filter
' returns True is the exception logged through modOTError.LogError and swallowed, and the getter
' then returns the default value of its result. The setters have empty bodies, so values assigned
' to these overridden properties are discarded.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports EldeLin

Public Class CReportVoteline
    Inherits CrystalDecisions.CrystalReports.Engine.ReportClass

    Public Sub New()
        MyBase.New()
    End Sub

    Private TheReportName As String = String.Empty
    ''' <summary>
    ''' Short file name of the embedded report, which the ReportClass base reads when loading the
    ''' definition; the getter returns the same literal on every call whatever was last assigned.
    ''' </summary>
    Public Overrides Property ResourceName() As String
        Get
            Dim Ret As String
            Dim NativeInfo As String = String.Empty

            ' The filter runs before the stack unwinds, so Marshal.GetExceptionPointers still
            ' refers to the exception being handled; if the filter returns False the exception
            ' propagates to the caller unlogged.
            Try
                Ret = "CReportVoteline.rpt"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), NativeInfo)
                ' The logged text is the managed stack trace, a blank line, a fixed header, then
                ' NativeInfo as it stands after the filter was handed it; the trailing False is
                ' passed straight through to LogError.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & NativeInfo, False)
            End Try

            ' Ret is assigned only inside the Try, so when the filter accepts an exception the
            ' caller receives Nothing instead of the file name.
            Return Ret

        End Get

        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Fixed at True for the base class; the empty setter means no caller can switch it off, and an
    ''' accepted exception would yield False.
    ''' </summary>
    Public Overrides Property NewGenerator() As Boolean
        Get
            Dim Ret As Boolean
            Dim NativeInfo As String = String.Empty

            Try
                Ret = True
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), NativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & NativeInfo, False)
            End Try

            Return Ret

        End Get
        Set(value As Boolean)
            ' Empty Setter
        End Set
    End Property

    ''' <summary>
    ''' Qualified form of the same report file, prefixed with WelteVia2020; if the .rpt file is
    ''' renamed, both this literal and the one in ResourceName carry its name.
    ''' </summary>
    Public Overrides Property FullResourceName() As String
        Get
            Dim Ret As String
            Dim NativeInfo As String = String.Empty

            Try
                Ret = "WelteVia2020.CReportVoteline.rpt"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), NativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & NativeInfo, False)
            End Try

            Return Ret

        End Get
        Set(value As String)
            ' Empty Setter
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid and never written into designer-generated code, since the
    ''' value is only available once a report definition is loaded.
    ''' </summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Section1() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim Ret As CrystalDecisions.CrystalReports.Engine.Section
            Dim NativeInfo As String = String.Empty

            Try
                ' SectionN reads the zero-based index N-1, so Section1 is Sections(0) and Section5
                ' is Sections(4); a definition with fewer sections makes the indexer throw, and
                ' the outcome then depends on the filter.
                Ret = Me.ReportDefinition.Sections(0)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), NativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & NativeInfo, False)
            End Try

            ' Nothing when the section lookup failed and the filter accepted the exception.
            Return Ret
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Section2() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim Ret As CrystalDecisions.CrystalReports.Engine.Section
            Dim NativeInfo As String = String.Empty

            Try
                Ret = Me.ReportDefinition.Sections(1)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), NativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & NativeInfo, False)
            End Try

            Return Ret
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Section3() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim Ret As CrystalDecisions.CrystalReports.Engine.Section
            Dim NativeInfo As String = String.Empty

            Try
                Ret = Me.ReportDefinition.Sections(2)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), NativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & NativeInfo, False)
            End Try

            Return Ret
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Section4() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim Ret As CrystalDecisions.CrystalReports.Engine.Section
            Dim NativeInfo As String = String.Empty

            Try
                Ret = Me.ReportDefinition.Sections(3)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), NativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & NativeInfo, False)
            End Try

            Return Ret
        End Get
    End Property
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property Section5() As CrystalDecisions.CrystalReports.Engine.Section
        Get
            Dim Ret As CrystalDecisions.CrystalReports.Engine.Section
            Dim NativeInfo As String = String.Empty

            Try
                Ret = Me.ReportDefinition.Sections(4)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), NativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & NativeInfo, False)
            End Try

            Return Ret
        End Get
    End Property

End Class
