''' <summary>
''' The AI editor's system dialog: the min:max:step ranges typed into its parameter grid, expanded by GetValues into one
''' system per combination, as the editor reads them after OK.
''' </summary>
Public Class AISystemSelectionTests

    ''' <summary>The parameter values of each system GetValues gives for MACD with these grid values (one per parameter).</summary>
    Private Shared Function Expand(ByVal ParamArray asValues() As String) As Single()()
        HostEngine.Bars()
        Dim oType As Type = GetType(CVotingEngineLib).Assembly.GetType("OSVotingEngine.frmAISystemSelection")
        Using oDialog As Form = CType(Activator.CreateInstance(oType, True), Form)
            Dim oForm As Object = oDialog
            oForm.Initialize("MACD", CVotingEngineLib.CreateSystemObject(modSDK.gcolAllSystems("MACD")), 0, "", True)
            Dim dtParameters As DataTable = oType.GetField("mdtParameters", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(oForm)
            For i As Integer = 0 To asValues.Length - 1
                dtParameters.Rows(i)("Value") = asValues(i)
            Next
            Dim aoSystems() As CSystemBase = Nothing
            oForm.GetValues("", aoSystems, 0, "")
            Return aoSystems.Select(Function(o) Enumerable.Range(0, o.NumParameters).Select(Function(n) o.ParameterValue(n)).ToArray()).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub RangesKeepTheirMaxAndASingleValueRangeIsExpandedFurther()
        ' A step of 0.1 reaches 1 after ten steps; a max between two steps is not passed.
        Assert.Equal(New Single() {0, 0.1F, 0.2F, 0.3F, 0.4F, 0.5F, 0.6F, 0.7F, 0.8F, 0.9F, 1}, Expand("0:1:0.1").Select(Function(a) a(0)).ToArray())
        Assert.Equal(New Single() {10, 12, 14, 16, 18}, Expand("10:19:2").Select(Function(a) a(0)).ToArray())
        ' A first range of one value, then a second range of three.
        Assert.Equal({"5 26", "5 27", "5 28"}, Expand("5:5:1", "26:28:1").Select(Function(a) a(0) & " " & a(1)).ToArray())
    End Sub

End Class
