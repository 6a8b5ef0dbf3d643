Option Explicit On

Imports System.Runtime.InteropServices

#Region "Scroll bar event"
''' <summary>
''' Handlers get the sender and a ScrollbarEventArgs, following the usual .NET event signature.
''' </summary>
Public Delegate Sub ScrollbarEventHandler(sender As Object, e As ScrollbarEventArgs)
''' <summary>
''' The values are implicit, Horizontal 0 and Vertical 1. Inserting a member before them renumbers
''' them.
''' </summary>
<Guid("C22653B6-FA7C-4325-AD7B-A7E4B6D87810")> Public Enum ScrollDirection
    Horizontal ' Indicates a horizontal scroll bar.
    Vertical   ' Indicates a vertical scroll bar. 
End Enum

#End Region

#Region "Shared Enums"
'=================================================================================
' enuParentCriteria
'

' The following Enum enuSelectionCriteria represents the various methods on which a child list of symbols can be selected
' The selection is based on the current active symbol, group or net.

#End Region

#Region "Printing and Reports"

#End Region
