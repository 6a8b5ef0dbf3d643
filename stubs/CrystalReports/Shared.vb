' Stand-in for CrystalDecisions.Shared: connection and log-on info, parameter values, export options,
' as the suite calls them.
Namespace [Shared]

    ''' <summary>
    ''' This stub holds only server, database, user and password, unlike the library's
    ''' ConnectionInfo, which also has members such as IntegratedSecurity.
    ''' </summary>
    Public Class ConnectionInfo
        Public Property ServerName() As String
        Public Property DatabaseName() As String
        Public Property UserID() As String
        Public Property Password() As String
    End Class

    Public Class TableLogOnInfo
        Public Property ConnectionInfo() As ConnectionInfo
    End Class

    Public Interface IParameterField
        ReadOnly Property Name() As String
        ReadOnly Property CurrentValues() As ParameterValues
    End Interface

    Public Class ParameterField
        Public Property Name() As String
        Public Property CurrentValues() As ParameterValues
    End Class

    Public Class ParameterFields
        Inherits List(Of ParameterField)
    End Class

    Public MustInherit Class ParameterValue
    End Class

    Public Class ParameterDiscreteValue
        Inherits ParameterValue
        Public Property Value() As Object
    End Class

    Public Class ParameterValues
        Inherits List(Of ParameterValue)

        Public Sub AddValue(ByVal value As Object)
            Dim oValue As New ParameterDiscreteValue
            oValue.Value = value
            Add(oValue)
        End Sub
    End Class

    Public Enum SortDirection
        AscendingOrder = 0
        DescendingOrder = 1
    End Enum

    ''' <summary>Named by the report wrappers' toolbox bitmap attribute only.</summary>
    Public Class ExportOptions
    End Class

    Public Class RequestContext
    End Class

End Namespace
