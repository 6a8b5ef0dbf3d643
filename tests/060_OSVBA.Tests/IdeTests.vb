''' <summary>
''' The script IDE as the host opens it (CIDE.GetInstance, ShowIDE) over the user's scripts: its tree, a click on a script
''' and the Compile button.
''' </summary>
Partial Public Class ScriptTests

    <Fact>
    Public Sub IdeListsTheScriptsOnceShowsAClickedOneAndReportsABrokenOne()
        EldeLin.modMain.goMouse = New Host.CHostMouse()
        EldeLin.modMain.goProcess = New Host.CHostProcess()
        Dim sBad As String = Path.Combine(Path.GetDirectoryName(msIndicator), "Broken.txt")
        Dim sUndef As String = Path.Combine(Path.GetDirectoryName(msSystem), "Undef.txt")
        File.WriteAllText(sBad, "#Indicator" & vbCrLf & "Dim f As Single" & vbCrLf & "f = C *" & vbCrLf & "Return f" & vbCrLf)
        Dim oIDE As CIDE = CIDE.GetInstance()
        oIDE.InitializeEditorControl()
        oIDE.ShowIDE(True)
        Dim oForm As frmIDE = Application.OpenForms.OfType(Of frmIDE)().First(Function(f) f.Visible)
        Try
            Dim oTree As TreeView = CType(oForm.Controls.Find("TreeView1", True)(0), TreeView)
            ' The script folders with their scripts; the IDE's translations in Temp are none.
            Assert.Equal({"Indicators: Broken.txt MyAvg.txt", "Systems: MyRise.txt", "Stops: "},
                         oTree.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text & ": " & String.Join(" ", n.Nodes.Cast(Of TreeNode)().Select(Function(c) c.Text).OrderBy(Function(s) s))))

            oTree.SelectedNode = oTree.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(n) n.Text = "Broken.txt")
            Assert.Equal(File.ReadAllText(sBad), oForm.GetEditor.GetCurrentText())

            Dim cmdCompile As Button = CType(oForm.Controls.Find("cmdCompile", True)(0), Button)
            cmdCompile.PerformClick()
            Dim txtBuild As Control = oForm.Controls.Find("txtBuild", True)(0)
            Assert.Contains("FileName: Broken.txt; Line: 3;", txtBuild.Text)
            Assert.Contains("Build failed.", txtBuild.Text)

            ' A call to an undeclared name in an If's condition, which the translation puts on a line of its own.
            File.Delete(sBad)
            File.WriteAllText(sUndef, "#System" & vbCrLf & "Dim g As Single" & vbCrLf & "g = C * 2" & vbCrLf & "If g > Undefd Then" & vbCrLf &
                              "    Signal = LongSignal" & vbCrLf & "End If" & vbCrLf)
            cmdCompile.PerformClick()
            Assert.Contains("FileName: Undef.txt; Line: 4;", txtBuild.Text)

            File.Delete(sUndef)
            cmdCompile.PerformClick()
            Assert.Contains("Build completed.", txtBuild.Text)
        Finally
            File.Delete(sBad)
            File.Delete(sUndef)
            oIDE.HideIDE()
        End Try
    End Sub

    ' A script that fails as it runs (a division by zero): the error goes to the IDE and the host's run goes on.
    <Fact>
    Public Sub ARuntimeErrorInAScriptIsReportedAndTheRunGoesOn()
        Dim sBad As String = Path.Combine(Path.GetDirectoryName(msIndicator), "DivZero.txt")
        File.WriteAllText(sBad, "#Indicator" & vbCrLf & "Dim n As Integer" & vbCrLf & "Dim f As Single" & vbCrLf & "f = C \ n" & vbCrLf & "Return f" & vbCrLf)
        Try
            Dim sOut As String = HostMain(0, "run", Library, "CVBAIndicator(" & sBad & ",False,False)", msBars)
            Assert.Contains("GetEntryFilterData: returned False" & Environment.NewLine & "Plot:", sOut)
        Finally
            File.Delete(sBad)
        End Try
    End Sub

End Class
