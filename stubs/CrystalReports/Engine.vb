' Stand-in for the Crystal Reports for .NET engine (CrystalDecisions.CrystalReports.Engine): the report
' document with its sections, tables, parameter and formula fields, as the suite calls them. No report
' layout (.rpt) exists here, so a report has no sections, tables or subreports of its own; the parameter
' values set on it are kept, and the viewer shows them (and the rows of any table bound to it) as text.
Imports System.ComponentModel
Imports System.Text
Imports CrystalDecisions.Shared

Namespace CrystalReports.Engine

    Public Class ReportDocument
        Inherits Component

        Private ReadOnly moDefinition As New ReportDefinition
        Private ReadOnly moDatabase As New Database
        Private ReadOnly moDataDefinition As New DataDefinition
        ''' <summary>
        ''' Nothing ever adds to this dictionary, so OpenSubreport fails for every name here,
        ''' whereas the real engine opens any subreport the loaded layout contains.
        ''' </summary>
        Private ReadOnly moSubreports As New Dictionary(Of String, ReportDocument)(StringComparer.OrdinalIgnoreCase)

        Public ReadOnly Property ReportDefinition() As ReportDefinition
            Get
                Return moDefinition
            End Get
        End Property

        Public ReadOnly Property Database() As Database
            Get
                Return moDatabase
            End Get
        End Property

        Public ReadOnly Property DataDefinition() As DataDefinition
            Get
                Return moDataDefinition
            End Get
        End Property

        ''' <summary>The parameter fields with their current values.</summary>
        Public ReadOnly Property ParameterFields() As ParameterFields
            Get
                Dim oFields As New ParameterFields
                For Each oDef As ParameterFieldDefinition In moDataDefinition.ParameterFields
                    Dim oField As New ParameterField
                    oField.Name = oDef.Name
                    oField.CurrentValues = oDef.CurrentValues
                    oFields.Add(oField)
                Next
                Return oFields
            End Get
        End Property

        ''' <summary>Sets a parameter's current value; a name the report lacks is added to it.</summary>
        Public Sub SetParameterValue(ByVal name As String, ByVal val As Object)
            Dim oDef As ParameterFieldDefinition = moDataDefinition.ParameterFields.Find(name)
            ' A name the report does not define is added here instead of rejected; the real engine
            ' fails when a parameter name is not in the layout.
            If oDef Is Nothing Then
                oDef = New ParameterFieldDefinition(name)
                moDataDefinition.ParameterFields.Add(oDef)
            End If
            oDef.CurrentValues.Clear()
            If TypeOf val Is ParameterValues Then
                For Each v As ParameterValue In DirectCast(val, ParameterValues)
                    oDef.CurrentValues.Add(v)
                Next
            Else
                oDef.CurrentValues.AddValue(val)
            End If
        End Sub

        Public Function OpenSubreport(ByVal subreportName As String) As ReportDocument
            Dim oSub As ReportDocument = Nothing
            If Not moSubreports.TryGetValue(subreportName, oSub) Then
                Throw New ArgumentException("Invalid subreport name: " & subreportName)
            End If
            Return oSub
        End Function

        ''' <summary>Re-reads the bound data; the parameter values are kept as they are.</summary>
        Public Sub Refresh()
        End Sub

        ''' <summary>No printer can be reached here, so printing fails as it does where none is installed.</summary>
        Public Sub PrintToPrinter(ByVal nCopies As Integer, ByVal collated As Boolean, ByVal startPageN As Integer, ByVal endPageN As Integer)
            ' This always throws, whatever the arguments, whereas the real engine prints the
            ' chosen pages to the report's printer.
            Throw New InvalidOperationException("No printers are installed.")
        End Sub

        ''' <summary>The report as text: each parameter's value, then each bound table's rows.</summary>
        Public Function ToText() As String
            Dim sb As New StringBuilder
            For Each oDef As ParameterFieldDefinition In moDataDefinition.ParameterFields
                sb.Append(oDef.Name).Append(": ")
                For Each v As ParameterValue In oDef.CurrentValues
                    If TypeOf v Is ParameterDiscreteValue Then sb.Append(Convert.ToString(DirectCast(v, ParameterDiscreteValue).Value))
                Next
                sb.AppendLine()
            Next
            For Each oTable As Table In moDatabase.Tables
                If oTable.DataSource Is Nothing Then Continue For
                sb.AppendLine().AppendLine("[" & oTable.Name & "]")
                Dim oView As DataView = oTable.DataSource.DefaultView
                Dim oSort As SortField = moDataDefinition.SortFields.FirstFor(oTable)
                If oSort IsNot Nothing Then
                    oView = New DataView(oTable.DataSource)
                    oView.Sort = oSort.Field.Name & If(oSort.SortDirection = SortDirection.DescendingOrder, " DESC", " ASC")
                End If
                Dim asCols As New List(Of String)
                For Each oCol As DataColumn In oTable.DataSource.Columns
                    asCols.Add(oCol.ColumnName)
                Next
                sb.AppendLine(String.Join(vbTab, asCols))
                For Each oRow As DataRowView In oView
                    Dim asVals As New List(Of String)
                    For Each sCol As String In asCols
                        asVals.Add(Convert.ToString(oRow(sCol)))
                    Next
                    sb.AppendLine(String.Join(vbTab, asVals))
                Next
            Next
            Return sb.ToString()
        End Function

    End Class

    ''' <summary>A typed report: its layout is the resource it names.</summary>
    Public Class ReportClass
        Inherits ReportDocument

        Public Overridable Property ResourceName() As String
        Public Overridable Property NewGenerator() As Boolean
        Public Overridable Property FullResourceName() As String
    End Class

    Public Class ReportDefinition
        Private ReadOnly moSections As New Sections
        Private ReadOnly moObjects As New ReportObjects

        Public ReadOnly Property Sections() As Sections
            Get
                Return moSections
            End Get
        End Property

        Public ReadOnly Property ReportObjects() As ReportObjects
            Get
                Return moObjects
            End Get
        End Property
    End Class

    Public Class Section
    End Class

    Public Class Sections
        Inherits List(Of Section)
    End Class

    Public Enum ReportObjectKind
        FieldObject = 1
        TextObject = 2
        LineObject = 3
        BoxObject = 4
        SubreportObject = 5
        PictureObject = 8
    End Enum

    Public Class ReportObject
        Public Property Name() As String
        Public Overridable ReadOnly Property Kind() As ReportObjectKind
            Get
                Return ReportObjectKind.TextObject
            End Get
        End Property
    End Class

    Public Class SubreportObject
        Inherits ReportObject
        Public Property SubreportName() As String
        Public Overrides ReadOnly Property Kind() As ReportObjectKind
            Get
                Return ReportObjectKind.SubreportObject
            End Get
        End Property
    End Class

    Public Class ReportObjects
        Inherits List(Of ReportObject)
    End Class

    Public Class Database
        Private ReadOnly moTables As New Tables

        Public ReadOnly Property Tables() As Tables
            Get
                Return moTables
            End Get
        End Property
    End Class

    Public Class Tables
        Inherits List(Of Table)

        Default Public Overloads ReadOnly Property Item(ByVal sName As String) As Table
            Get
                Dim oTable As Table = Find(sName)
                If oTable Is Nothing Then Throw New ArgumentException("Invalid table name: " & sName)
                Return oTable
            End Get
        End Property

        Public Overloads Function Find(ByVal sName As String) As Table
            For Each oTable As Table In Me
                If String.Equals(oTable.Name, sName, StringComparison.OrdinalIgnoreCase) Then Return oTable
            Next
            Return Nothing
        End Function
    End Class

    Public Class Table
        Private ReadOnly msName As String
        Private moSource As DataTable
        Private moLogOn As TableLogOnInfo

        Public Sub New(ByVal sName As String)
            msName = sName
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return msName
            End Get
        End Property

        ''' <summary>The data bound to the table (Nothing until SetDataSource).</summary>
        Public ReadOnly Property DataSource() As DataTable
            Get
                Return moSource
            End Get
        End Property

        Public ReadOnly Property LogOnInfo() As TableLogOnInfo
            Get
                ' This stays Nothing until ApplyLogOnInfo is called, whereas the real table gives
                ' the log-on info its layout holds.
                Return moLogOn
            End Get
        End Property

        Public ReadOnly Property Fields() As DatabaseFieldDefinitions
            Get
                Dim oFields As New DatabaseFieldDefinitions
                If moSource IsNot Nothing Then
                    For Each oCol As DataColumn In moSource.Columns
                        oFields.Add(New DatabaseFieldDefinition(Me, oCol.ColumnName))
                    Next
                End If
                Return oFields
            End Get
        End Property

        Public Sub SetDataSource(ByVal val As Object)
            If TypeOf val Is DataTable Then
                moSource = DirectCast(val, DataTable)
            ElseIf TypeOf val Is DataSet AndAlso DirectCast(val, DataSet).Tables.Contains(msName) Then
                moSource = DirectCast(val, DataSet).Tables(msName)
            Else
                ' Only a DataTable, or a DataSet holding a table of this table's name, is accepted
                ' here; the real engine also binds other sources, such as a data reader or an
                ' enumerable of objects.
                Throw New ArgumentException("Unsupported data source for table " & msName)
            End If
        End Sub

        Public Sub ApplyLogOnInfo(ByVal logOnInfo As TableLogOnInfo)
            ' The info is only stored and no server is contacted, whereas the real engine applies
            ' it to the table's connection.
            moLogOn = logOnInfo
        End Sub
    End Class

    Public Class FieldDefinition
        Public Property Name() As String
    End Class

    Public Class DatabaseFieldDefinition
        Inherits FieldDefinition
        Private ReadOnly moTable As Table

        Friend Sub New(ByVal oTable As Table, ByVal sName As String)
            moTable = oTable
            Name = sName
        End Sub

        Public ReadOnly Property Table() As Table
            Get
                Return moTable
            End Get
        End Property
    End Class

    Public Class DatabaseFieldDefinitions
        Inherits List(Of DatabaseFieldDefinition)

        Default Public Overloads ReadOnly Property Item(ByVal sName As String) As DatabaseFieldDefinition
            Get
                For Each oField As DatabaseFieldDefinition In Me
                    If String.Equals(oField.Name, sName, StringComparison.OrdinalIgnoreCase) Then Return oField
                Next
                Throw New ArgumentException("Invalid field name: " & sName)
            End Get
        End Property
    End Class

    Public Class DataDefinition
        Private ReadOnly moParameters As New ParameterFieldDefinitions
        Private ReadOnly moFormulas As New FormulaFieldDefinitions
        Private ReadOnly moSortFields As New SortFields

        Public ReadOnly Property ParameterFields() As ParameterFieldDefinitions
            Get
                Return moParameters
            End Get
        End Property

        Public ReadOnly Property FormulaFields() As FormulaFieldDefinitions
            Get
                Return moFormulas
            End Get
        End Property

        Public ReadOnly Property SortFields() As SortFields
            Get
                Return moSortFields
            End Get
        End Property
    End Class

    Public Class ParameterFieldDefinition
        Inherits FieldDefinition
        Implements IParameterField

        Private ReadOnly moValues As New ParameterValues

        Public Sub New(ByVal sName As String)
            Name = sName
        End Sub

        Public ReadOnly Property CurrentValues() As ParameterValues
            Get
                Return moValues
            End Get
        End Property

        Private ReadOnly Property IParameterField_Name() As String Implements IParameterField.Name
            Get
                Return Name
            End Get
        End Property

        Private ReadOnly Property IParameterField_CurrentValues() As ParameterValues Implements IParameterField.CurrentValues
            Get
                Return moValues
            End Get
        End Property
    End Class

    Public Class ParameterFieldDefinitions
        Inherits List(Of ParameterFieldDefinition)

        Public Overloads Function Find(ByVal sName As String) As ParameterFieldDefinition
            For Each oDef As ParameterFieldDefinition In Me
                If String.Equals(oDef.Name, sName, StringComparison.OrdinalIgnoreCase) Then Return oDef
            Next
            Return Nothing
        End Function
    End Class

    Public Class FormulaFieldDefinition
        Inherits FieldDefinition
        Public Property Text() As String
    End Class

    Public Class FormulaFieldDefinitions
        Inherits List(Of FormulaFieldDefinition)

        Default Public Overloads ReadOnly Property Item(ByVal sName As String) As FormulaFieldDefinition
            Get
                For Each oDef As FormulaFieldDefinition In Me
                    If String.Equals(oDef.Name, sName, StringComparison.OrdinalIgnoreCase) Then Return oDef
                Next
                Throw New ArgumentException("Invalid formula field name: " & sName)
            End Get
        End Property
    End Class

    Public Class SortField
        Public Property Field() As DatabaseFieldDefinition
        Public Property SortDirection() As SortDirection
    End Class

    Public Class SortFields
        Inherits List(Of SortField)

        Default Public Overloads ReadOnly Property Item(ByVal nIndex As Integer) As SortField
            Get
                ' The layout's first sort field; one is made when the layout names none.
                While Count <= nIndex
                    ' An index past the end grows the list here; the real collection holds only
                    ' the layout's sort fields and rejects such an index.
                    Add(New SortField)
                End While
                Return MyBase.Item(nIndex)
            End Get
        End Property

        Friend Function FirstFor(ByVal oTable As Table) As SortField
            For Each oSort As SortField In Me
                If oSort.Field IsNot Nothing AndAlso oSort.Field.Table Is oTable Then Return oSort
            Next
            Return Nothing
        End Function
    End Class

End Namespace
