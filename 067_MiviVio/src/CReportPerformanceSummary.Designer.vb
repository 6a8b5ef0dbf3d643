Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports EldeLin

Public Class CReportPerformanceSummary
    Inherits ReportClass
	
	Public Sub New()
		MyBase.New
	End Sub
	
	Public Overrides Property ResourceName() As String
		Get
			Dim i As String = String.Empty
			Try
				Return "CReportPerformanceSummary.rpt"
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
	Public Overrides Property NewGenerator() As Boolean
		Get
			Dim i As String = String.Empty
			Try
				Return true
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return False
		End Get
		Set
			' Do nothing
		End Set
	End Property
	
	Public Overrides Property FullResourceName() As String
		Get
			Dim i As String = String.Empty
			Try
				Return "OTReportingEngine2020.CReportPerformanceSummary.rpt"
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
		Set
			' do nothing
		End Set
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Section1() As Section
		Get
			Dim i As String = String.Empty
			Try
				Return Me.ReportDefinition.Sections(0)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Section2() As Section
		Get
			Dim i As String = String.Empty
			Try
				Return Me.ReportDefinition.Sections(1)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Section3() As Section
		Get
			Dim i As String = String.Empty
			Try
				Return Me.ReportDefinition.Sections(2)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Section16() As Section
		Get
			Dim i As String = String.Empty
			Try
				Return Me.ReportDefinition.Sections(3)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Section10() As Section
		Get
			Dim i As String = String.Empty
			Try
				Return Me.ReportDefinition.Sections(4)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Section4() As Section
		Get
			Dim i As String = String.Empty
			Try
				Return Me.ReportDefinition.Sections(5)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Section5() As Section
		Get
			Dim i As String = String.Empty
			Try
				Return Me.ReportDefinition.Sections(6)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_REPORT_TITLE() As IParameterField
		Get
			Dim i As String = String.Empty
			Try
				Return Me.DataDefinition.ParameterFields(0)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_PROFILE_NAME() As IParameterField
		Get
			Dim i As String = String.Empty
			Try
				Return Me.DataDefinition.ParameterFields(1)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_PERIODICITY() As IParameterField
		Get
			Dim i As String = String.Empty
			Try
				Return Me.DataDefinition.ParameterFields(2)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_REPORT_FOCUS() As IParameterField
		Get
			Dim i As String = String.Empty
			Try
				Return Me.DataDefinition.ParameterFields(3)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_REPORT_ON() As IParameterField
		Get
			Dim i As String = String.Empty
			Try
				Return Me.DataDefinition.ParameterFields(4)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_STRATEGY_NAME() As IParameterField
		Get
			Dim i As String = String.Empty
			Try
				Return Me.DataDefinition.ParameterFields(5)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
	
	<Browsable(false),  _
	 DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)>  _
	Public ReadOnly Property Parameter_SYMBOL() As IParameterField
		Get
			Dim i As String = String.Empty
			Try
				Return Me.DataDefinition.ParameterFields(6)
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
	End Property
End Class


<ToolboxBitmapAttribute(GetType(CrystalDecisions.Shared.ExportOptions), "report.bmp")>  _
Public Class CachedCReportPerformanceSummary
    Inherits Component
    Implements ICachedReport
	
	Public Sub New()
		MyBase.New
	End Sub
	
	Public Overridable Property IsCacheable() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.IsCacheable
		Get
			Dim i As String = String.Empty
			Try
				Return true
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return False
		End Get
		Set
		End Set
	End Property
	
	Public Overridable Property ShareDBLogonInfo() As Boolean Implements CrystalDecisions.ReportSource.ICachedReport.ShareDBLogonInfo
		Get
			Dim i As String = String.Empty
			Try
				Return false
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return False
		End Get
		Set
		End Set
	End Property
	
	Public Overridable Property CacheTimeOut() As TimeSpan Implements CrystalDecisions.ReportSource.ICachedReport.CacheTimeOut
		Get
			Dim i As String = String.Empty
			Try
				Return CachedReportConstants.DEFAULT_TIMEOUT
			Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
				modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
			End Try
			Return Nothing
		End Get
		Set
		End Set
	End Property
	
	Public Overridable Function CreateReport() As ReportDocument Implements CrystalDecisions.ReportSource.ICachedReport.CreateReport
		Dim i As String = String.Empty
		Try
			Dim rpt As CReportPerformanceSummary = New CReportPerformanceSummary()
			rpt.Site = Me.Site
			Return rpt
		Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
			modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
		End Try
		Return Nothing
	End Function
	
	Public Overridable Function GetCustomizedCacheKey(ByVal request As RequestContext) As String Implements CrystalDecisions.ReportSource.ICachedReport.GetCustomizedCacheKey
		'
		' The key returned by this method will be used to lookup the cache
		' If a key is not returned, the ReportSource object will make one.
		' Make sure the key returned reflects any change in the report content.
		' By default, the ReportSource makes a key using the report name,
		' parameter values, data selection formula, sort order, and the
		' like. If this method is not overridden or returns nothing, a default
		' key will be used.
		'
		Dim i As String = String.Empty
		Try
			Return Nothing
		Catch j As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), i)
			modOTError.LogError(j, Err.Number, Err.Description, j.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & i, False)
		End Try
		Return Nothing
	End Function
End Class
