Option Strict On
Option Explicit On

Imports System.Collections.Generic

''' <summary>
''' interface on an EasySetup
''' </summary>
<System.Runtime.InteropServices.Guid("545A0AD5-B674-4EC8-BE1C-6868509691BF")>
Public Interface IEasySetup
    ''' <summary>
    ''' name of the EasySetup
    ''' </summary>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' list of all the columns of the easy setup
    ''' </summary>
    ReadOnly Property Columns() As IList(Of IEasySetupColumn)

    ''' <summary>
    ''' Ordinal is settable on the column, so it need not equal the column's position in Columns.
    ''' </summary>
    Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean

End Interface

''' <summary>
''' interface on an EasySetupColumn
''' </summary>
<System.Runtime.InteropServices.Guid("5C885E06-560D-4584-AB96-AADC0916E348")>
Public Interface IEasySetupColumn
    ''' <summary>
    ''' the number ordinal of the column in the easy Setup
    ''' </summary>
    Property Ordinal() As Integer

    ''' <summary>
    ''' One Integer, unlike the separate periodicity and compression used by the managers.
    ''' </summary>
    Property Timeframe() As Integer

    ''' <summary>
    ''' The rule and colour index come back ByRef; the Boolean is the only success signal.
    ''' </summary>
    Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean

End Interface
