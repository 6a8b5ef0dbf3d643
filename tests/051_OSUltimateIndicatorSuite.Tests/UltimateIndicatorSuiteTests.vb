''' <summary>
''' The library as the host lists it (stubs/Host): the library class alone, with its ID and name,
''' no plug-in classes.
''' </summary>
Public Class UltimateIndicatorSuiteTests

    <Fact>
    Public Sub LibraryListsAloneWithItsIdAndName()
        Dim oOut As New StringWriter()
        Dim oOld As TextWriter = Console.Out
        Console.SetOut(oOut)
        Try
            Assert.Equal(0, Global.Host.Program.Main({"list", GetType(CSystemsLib).Assembly.Location}))
        Finally
            Console.SetOut(oOld)
        End Try
        Assert.Equal("library        OSUltimateIndicatorSuite.CSystemsLib" & vbLf & "               ID 202, ""Ultimate Indicator Suite""" & vbLf, oOut.ToString().Replace(vbCrLf, vbLf))
    End Sub

End Class
