' Opens the drawing tools' settings dialogs through DoSettings, which blocks in a modal loop, and
' drives them from Application.Idle handlers that run inside that loop. RunDialog waits for the
' named form to be visible, lets the test edit its controls, then clicks cmdOK. The Eights test
' adds a second Idle handler that answers message boxes. The last test reaches the frmPictures
' form of the CSystemPlot assembly by reflection and checks that it loads its alert images.
Imports System.Windows.Forms

Public Class FormTests

    ' Runs a tool's settings dialog as the chart does (DoSettings shows it modally); once the dialog
    ' is up, onShown gets it, and its cmdOK is clicked.
    Private Shared Function RunDialog(ByVal oGraph As CGraphBase, ByVal sForm As String, ByVal onShown As Action(Of Form)) As Boolean
        ' Idle fires again and again while the modal loop waits, so this flag makes the handler
        ' act only once.
        Dim bDone As Boolean = False
        Dim oIdle As EventHandler = Sub(sender, e)
                                        If bDone Then Return
                                        Dim oForm As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = sForm AndAlso f.Visible)
                                        If oForm Is Nothing Then Return
                                        ' Set before onShown runs, so Idle events from a nested
                                        ' modal loop inside onShown (the Eights test's message
                                        ' box) return at once instead of running onShown again on
                                        ' the dialog that is still visible.
                                        bDone = True
                                        onShown(oForm)
                                        ' Find with True also searches nested containers. Index 0
                                        ' throws if the form has no cmdOK.
                                        CType(oForm.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                                    End Sub
        AddHandler Application.Idle, oIdle
        Try
            Return oGraph.DoSettings(Nothing)
        Finally
            ' The handler is removed even when DoSettings throws, so it cannot act on dialogs in
            ' later tests. The assertion then reports a dialog that never appeared.
            RemoveHandler Application.Idle, oIdle
            Assert.True(bDone, sForm & " was not shown")
        End Try
    End Function

    <Fact>
    Public Sub TrendlineSettings_OkAppliesTheNewWidth()
        Dim oLine As CDrawTrendline = DrawingToolTests.PlaceTrendline(New CTestPicture(), DrawingToolTests.NewDP(20))
        oLine.SetProperties(enuGraphPropId.lLineWidth, 1)

        Dim bChanged As Boolean = RunDialog(oLine, "frmTrendLineSet",
                                            Sub(oForm) CType(oForm.Controls.Find("UdLineWidth", True)(0), NumericUpDown).Value = 4)

        Assert.True(bChanged)
        Assert.Equal(4, CInt(oLine.GetProperties(enuGraphPropId.lLineWidth)))
    End Sub

    ' OK with the extend bars out of range says so (the box answered) and keeps the dialog; OK
    ' after the correction saves the edits.
    <Fact>
    Public Sub EightsSettings_OkWithABadFieldKeepsTheDialogForTheCorrection()
        Dim oEights As New CDrawEights()
        DrawingToolTests.Place(oEights, DrawingToolTests.NewDP(20), 6, 117)
        Dim bKept As Boolean
        Dim oBox As EventHandler = Sub(sender, e)
                                       ' Clicks the first button of any visible form whose type is
                                       ' named MessageBoxForm. This closes the validation box
                                       ' raised by the first OK without user input.
                                       Dim oForm As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm")
                                       If oForm IsNot Nothing Then oForm.Controls.OfType(Of Button)().First().PerformClick()
                                   End Sub
        AddHandler Application.Idle, oBox
        Try
            Assert.True(RunDialog(oEights, "frmTrendLineSet",
                                  Sub(oForm)
                                      CType(oForm.Controls.Find("UdLineWidth", True)(0), NumericUpDown).Value = 4
                                      oForm.Controls.Find("txtNumExtendBars", True)(0).Text = "0"
                                      ' With "0" the dialog must stay open (DialogResult None).
                                      ' The "5" typed next is what RunDialog's own cmdOK click
                                      ' then saves.
                                      CType(oForm.Controls.Find("cmdOK", True)(0), Button).PerformClick()
                                      bKept = oForm.DialogResult = DialogResult.None
                                      oForm.Controls.Find("txtNumExtendBars", True)(0).Text = "5"
                                  End Sub))
        Finally
            RemoveHandler Application.Idle, oBox
        End Try
        Assert.True(bKept)
        Assert.Equal(4, CInt(oEights.GetProperties(TrendVectorProperty.LineWidth)))
    End Sub

    <Fact>
    Public Sub FulcrumSettings_OpensAndOkWithoutChangesChangesNothing()
        Dim oFulcrum As New CDrawFulcrum()
        oFulcrum.Initialize(New CTestPicture(), Nothing, DrawingToolTests.NewDP(20))
        oFulcrum.SetProperties(GRAPH_PROP.enuDateStart, #1/3/2020#)
        oFulcrum.SetProperties(GRAPH_PROP.enuDateEnd, #1/9/2020#)
        oFulcrum.SetProperties(GRAPH_PROP.enuPriceEnd, 110.0F)

        ' DoSettings returns False here because OK was pressed with no edits.
        Assert.False(RunDialog(oFulcrum, "frmFulcrumLineSet", Sub(oForm) Assert.True(oForm.Controls.Find("nudFulcrumCushionLineWidth", True).Length = 1)))
    End Sub

    <Fact>
    Public Sub Pictures_HoldTheAlertImages()
        Dim tForm As Type = GetType(CSystemPlot).Assembly.GetType("OSGraphs.frmPictures")
        ' DefInstance is a shared property, so it is read with no target object.
        Dim oForm As Form = CType(tForm.GetProperty("DefInstance").GetValue(Nothing), Form)
        Try
            oForm.Show()
            For Each sName As String In {"picAlertEnabled", "picAlertDisabled"}
                Assert.NotNull(CType(oForm.Controls.Find(sName, True)(0), PictureBox).Image)
            Next
        Finally
            oForm.Close()
        End Try
    End Sub

End Class
