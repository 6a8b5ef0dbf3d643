Imports System.Collections.Generic
Imports System.Runtime.InteropServices

''' <summary>
''' Defines the interface for an EasySetup.
''' </summary>
''' <remarks></remarks>
<Guid("2ACFCDFB-D422-4853-81BE-377C304DCA36")> _
Public Interface IEasySetup

#Region "Properties"
    ''' <summary>
    ''' Gets the name of the easy setup.
    ''' </summary>
    ReadOnly Property Name() As String

    ''' <summary>
    ''' Gets the columns in the setup.
    ''' </summary>
    ReadOnly Property Columns() As IList(Of IEasySetupColumn)
#End Region

#Region "Methods"
    ''' <summary>
    ''' Tries to get the column with the provided ordinal.
    ''' </summary>
    ''' <param name="nOrdinal">Ordinal of the column.</param>
    ''' <param name="oColumn">[OUTPUT] Column at the corresponding ordinal.</param>
    ''' <returns>True if the column was successfully found, false otherwise.</returns>
    ''' <remarks></remarks>
    Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean
#End Region
End Interface
