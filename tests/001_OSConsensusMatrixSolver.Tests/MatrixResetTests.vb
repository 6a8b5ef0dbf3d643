''' <summary>
''' The "Reset Consensus Matrix" dialog as 098's settings form drives it: Initialize, ShowDialog,
''' GetValues.
''' </summary>
Public Class MatrixResetTests

    ''' <summary>
    ''' Looks only at the form's direct Controls; a missing or nested name gives Nothing and fails
    ''' on the next member access.
    ''' </summary>
    Private Shared Function Box(ByVal oForm As Form, ByVal sName As String) As CheckBox
        Return CType(oForm.Controls(sName), CheckBox)
    End Function

    ''' <summary>Answers the confirmation box with the given button once it is up.</summary>
    Private Shared Function Answer(ByVal sButton As String) As Timer
        ' The dialog's confirmation box is modal, so the answer has to come from a timer that
        ' polls every 200 ms while that box's message loop runs.
        Dim oTimer As New Timer() With {.Interval = 200}
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As Form In Application.OpenForms
                                        For Each oControl As Control In oForm.Controls
                                            ' The "&" mnemonic markers are stripped before
                                            ' comparing captions. frmMatrixReset itself is
                                            ' skipped, so its own buttons are never clicked.
                                            If TypeOf oControl Is Button AndAlso oControl.Text.Replace("&", "") = sButton AndAlso Not TypeOf oForm Is frmMatrixReset Then
                                                ' The timer stops before clicking so it answers
                                                ' exactly one box.
                                                oTimer.Stop()
                                                CType(oControl, Button).PerformClick()
                                                Exit Sub
                                            End If
                                        Next
                                    Next
                                End Sub
        oTimer.Start()
        Return oTimer
    End Function

    <Fact>
    Public Sub MissingItemsAreRelabelledAndLocked()
        Using oForm As New frmMatrixReset()
            ' Initialize takes the matrices, mining and samples flags; the missing matrices and
            ' samples are relabelled, and the matrices box is disabled.
            oForm.Initialize(False, True, False)
            Assert.Equal("No trained matrices", Box(oForm, "chkResetMatrices").Text)
            Assert.False(Box(oForm, "chkResetMatrices").Enabled)
            Assert.True(Box(oForm, "chkResetMining").Enabled)
            Assert.Equal("No data samples", Box(oForm, "chkResetSamples").Text)
        End Using
    End Sub

    <Fact>
    Public Sub MiningForcesAndLocksMatricesYesConfirms()
        Using oForm As New frmMatrixReset()
            oForm.Initialize(True, True, True)
            ' Checking mining forces matrices to checked and disables it; unchecking mining
            ' enables it again but leaves it checked.
            Box(oForm, "chkResetMining").Checked = True
            Assert.True(Box(oForm, "chkResetMatrices").Checked)
            Assert.False(Box(oForm, "chkResetMatrices").Enabled)
            Box(oForm, "chkResetMining").Checked = False
            Assert.True(Box(oForm, "chkResetMatrices").Enabled)
            Assert.True(Box(oForm, "chkResetMatrices").Checked)

            ' Answer is armed before the OK click because the click raises the confirmation box,
            ' and the timer clicks Yes inside that box's loop.
            AddHandler oForm.Shown, Sub()
                                        Answer("Yes")
                                        oForm.cmdOK.PerformClick()
                                    End Sub
            Assert.Equal(DialogResult.OK, oForm.ShowDialog())
            Dim bMatrix, bMining, bSamples As Boolean
            ' Only the forced matrices flag comes back set; mining was unchecked again and samples
            ' were never checked.
            oForm.GetValues(bMatrix, bMining, bSamples)
            Assert.True(bMatrix)
            Assert.False(bMining)
            Assert.False(bSamples)
        End Using
    End Sub

    <Fact>
    Public Sub NoAnswerKeepsTheDialogAndNothingCheckedCancels()
        Using oForm As New frmMatrixReset()
            oForm.Initialize(True, True, True)
            Dim nClicks As Integer
            ' Answering No leaves the form open, as the Visible assert shows. OK with nothing
            ' checked then ends the dialog with Cancel.
            AddHandler oForm.Shown, Sub()
                                        Box(oForm, "chkResetSamples").Checked = True
                                        Answer("No")
                                        oForm.cmdOK.PerformClick()
                                        Assert.True(oForm.Visible)
                                        Box(oForm, "chkResetSamples").Checked = False
                                        oForm.cmdOK.PerformClick()
                                    End Sub
            Assert.Equal(DialogResult.Cancel, oForm.ShowDialog())
        End Using
    End Sub
End Class
