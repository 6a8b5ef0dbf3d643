' Defines abstract base classes that bind the platform's seasonality and signal interfaces to
' overridable members, plus a serializable, COM-visible holder for two sorted lists. Derived
' signal classes implement each operation once, on CSignalsBase. CSignalsExBase then serves the
' IOTSignalsEx interface by forwarding every call to those same members. Trade lookup always flows
' through GetNextTradeEx, whether it is reached through GetNextTrade or through either interface.
#Region "imports"
Imports System
Imports VB = Microsoft.VisualBasic
Imports System.Collections
Imports System.Runtime.InteropServices
#End Region

Public MustInherit Class CSeasonalityBase
    Implements IOTSeasonalityData
    Public MustOverride ReadOnly Property Data() As Single() Implements IOTSeasonalityData.Data
    Public MustOverride ReadOnly Property NumRecs() As Integer Implements IOTSeasonalityData.NumRecs
    Public MustOverride ReadOnly Property Commodity() As String Implements IOTSeasonalityData.Commodity
End Class

<ComClass("BE1EC95F-523E-4FF6-BDB9-D386F3A5D229", "6DC36264-BC00-40B7-9F5E-6960F584D0BA"), Serializable()> Public Class CSFData

'Parameters---------------------------------------------------------------
Private mcolParam As SortedList
'Report Data--------------------------------------------------------------
Private mcolReportData As SortedList

''' <summary>
''' Returns the stored reference itself, so a caller that edits the list changes what every later
''' caller sees.
''' </summary>
Public Function GetParameterData() As SortedList
GetParameterData = mcolParam
End Function

''' <summary>
''' Keeps the caller's list by reference rather than copying it; passing Nothing makes
''' GetParameterData return Nothing.
''' </summary>
Public Sub SetParameterData(ByVal colParam As SortedList)
mcolParam = colParam
End Sub

''' <summary>
''' Shares the list by reference in the same way as GetParameterData.
''' </summary>
Public Function GetReportData() As SortedList
GetReportData = mcolReportData
End Function

''' <summary>
''' Replaces the report list wholesale; the earlier list is no longer held here.
''' </summary>
Public Sub SetReportData(ByVal colParam As SortedList)
mcolReportData = colParam
End Sub

End Class

Public MustInherit Class CSignalsBase
    Implements IOTSignals

    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignals.AddSignal


    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo) Implements IOTSignals.AddSignal


    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer) Implements IOTSignals.AddSignal

    Public MustOverride Sub AddSignal(ByVal nSignal As enuSignals, ByVal fValue As Single, ByVal nRec As Integer, ByVal aoPositions() As CPositionInfo) Implements IOTSignals.AddSignal


    ''' <summary>
    ''' Forwards to GetNextTradeEx and ignores aoPositions, so the caller's array comes back
    ''' unchanged unless a subclass overrides this method. The Boolean result and the ByRef record
    ''' numbers come entirely from GetNextTradeEx.
    ''' </summary>
    Public Overridable Function GetNextTrade(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean, ByRef aoPositions() As CPositionInfo) As Boolean Implements IOTSignals.GetNextTrade
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function

    Public MustOverride Function GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignals.GetNextTradeEx


    Public MustOverride Sub Reset() Implements IOTSignals.Reset


    Public MustOverride Sub AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignals.AddSignalToPlot


    ''' <summary>
    ''' With no explicit values, enuLongs is 0, enuShorts is 1 and enuBoth is 2.
    ''' </summary>
    <Guid("24C298FB-856A-422B-9810-1EF844B55891")> Public Enum enumAcceptableSignals
        enuLongs
        enuShorts
        enuBoth
    End Enum

    Public MustOverride Property AcceptableSignals() As enumAcceptableSignals Implements IOTSignals.AcceptableSignals

End Class

Partial Public MustInherit Class CSignalsExBase : Inherits CSignalsBase
    Implements IOTSignalsEx


    ''' <summary>
    ''' Private explicit implementations like this one are reachable only through an IOTSignalsEx
    ''' reference, and each forwards to the matching CSignalsBase member. A subclass override
    ''' therefore serves both interfaces.
    ''' </summary>
    Private Sub IOTSignalsEx_AddSignal(ByVal nSignal As enuSignals, ByVal nRec As Integer) Implements IOTSignalsEx.AddSignal
        AddSignal(nSignal, nRec)
    End Sub

    Private Sub IOTSignalsEx_AddSignalToPlot(ByVal nSignal As enuSignals, ByVal nRec As Integer, ByVal fPlotAtValue As Single, ByVal nZone As enuPCDChartZone) Implements IOTSignalsEx.AddSignalToPlot
        AddSignalToPlot(nSignal, nRec, fPlotAtValue, nZone)
    End Sub

    Private Function IOTSignalsEx_GetNextTradeEx(ByVal nStartRec As Integer, ByRef nEntryRec As Integer, ByRef nExitRec As Integer, ByRef nNextEntryRec As Integer, ByRef nLastExitRec As Integer, ByRef fEntryValue As Single, ByRef bLong As Boolean) As Boolean Implements IOTSignalsEx.GetNextTradeEx
        Return GetNextTradeEx(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong)
    End Function

    ''' <summary>
    ''' Exposes LastSignal under the interface name without adding its own state.
    ''' </summary>
    Private ReadOnly Property IOTSignalsEx_LastSignal() As enuSignals Implements IOTSignalsEx.LastSignal
        Get
            Return LastSignal
        End Get
    End Property

    Private Sub IOTSignalsEx_Reset() Implements IOTSignalsEx.Reset
        Reset()
    End Sub


    ''' <summary>
    ''' NumberOfSignals and the Arr arrays below are abstract, so each subclass decides how they are
    ''' stored and whether they stay the same length.
    ''' </summary>
    Public MustOverride ReadOnly Property NumberOfSignals() As Integer Implements IOTSignalsEx.NumberOfSignals


    Public MustOverride ReadOnly Property ArrPlotAtValues() As Single() Implements IOTSignalsEx.ArrPlotAtValues


    Public MustOverride ReadOnly Property ArrRecordNumbers() As Integer() Implements IOTSignalsEx.ArrRecordNumbers


    Public MustOverride ReadOnly Property ArrSignals() As enuSignals() Implements IOTSignalsEx.ArrSignals


    Public MustOverride ReadOnly Property ArrZone() As enuPCDChartZone() Implements IOTSignalsEx.ArrZone

End Class
