Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Training progress of the Consensus block's matrices (098 CBlockConsensus shows it, calls Run and
''' disposes it). Run trains the long and the short matrix on the block's collected samples, as
''' the long matrix's TrainFor allows, showing each epoch's certainty. Stop ends the current
''' side's training and keeps the best matrix found so far.
''' </summary>
Public Class frmMatrixRun

    Private moMatrix As CMatrix

    ''' <summary>
    ''' Trains and saves both sides for sSymbol (Nothing for global matrices). With bClose the form
    ''' closes when done; otherwise it stays up with the results until the user closes it. True
    ''' when at least one side was trained.
    ''' </summary>
    Public Function Run(ByVal sUniqueID As String, ByVal sSymbol As String, ByVal oLongMatrix As CMatrix, ByVal oShortMatrix As CMatrix, ByVal anInputTypesLong() As Integer, ByVal anInputTypesShort() As Integer, ByVal bClose As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim bRet As Boolean

        Try
            If oLongMatrix.TrainFor <> CMatrix.enuTrainFor.enuTrainForShort Then
                bRet = TrainSide(True, sUniqueID, sSymbol, oLongMatrix, anInputTypesLong) Or bRet
            End If
            If oLongMatrix.TrainFor <> CMatrix.enuTrainFor.enuTrainForLong Then
                bRet = TrainSide(False, sUniqueID, sSymbol, oShortMatrix, anInputTypesShort) Or bRet
            End If

            cmdStop.Enabled = False
            cmdClose.Enabled = True
            If bClose Then
                Me.Close()
            Else
                ' Modeless: the caller disposes the form when Run returns, so Run waits here.
                Do While Me.Visible
                    Application.DoEvents()
                    Threading.Thread.Sleep(20)
                Loop
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

        Return bRet
    End Function

    Private Function TrainSide(ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal oMatrix As CMatrix, ByVal anInputTypes() As Integer) As Boolean
        Dim sSide As String = TL(CStr(IIf(bLong, "long", "short")))
        Dim bRet As Boolean

        lblStatus.Text = TL("Training the %1 matrix", sSide) & CStr(IIf(String.IsNullOrEmpty(sSymbol), "", " " & TL("for %1", sSymbol))) & "..."
        lblEpoch.Text = ""
        lblCertainty.Text = ""
        lblOOSCertainty.Text = ""
        pbEpochs.Value = 0
        pbEpochs.Maximum = Math.Max(1, CInt(IIf(oMatrix.Manual, oMatrix.ConvergenceStop, oMatrix.Epochs)))
        Application.DoEvents()

        moMatrix = oMatrix
        If anInputTypes IsNot Nothing Then oMatrix.SetBinArray(anInputTypes)
        AddHandler oMatrix.Epoch, AddressOf Matrix_Epoch
        bRet = oMatrix.Train(bLong, sUniqueID, sSymbol)
        RemoveHandler oMatrix.Epoch, AddressOf Matrix_Epoch
        moMatrix = Nothing

        If bRet Then
            lblStatus.Text = TL("The %1 matrix is trained.", sSide)
        Else
            lblStatus.Text = TL("No %1 samples were collected to train with.", sSide)
        End If
        Return bRet
    End Function

    Private Sub Matrix_Epoch(ByVal nEpoch As Integer, ByVal fCertainty As Single, ByVal fOOSCertainty As Single)
        lblEpoch.Text = TL("Epoch: ") & nEpoch
        lblCertainty.Text = TL("Certainty: ") & Format(fCertainty, "0.00") & " %"
        lblOOSCertainty.Text = TL("Out-of-sample certainty: ") & Format(fOOSCertainty, "0.00") & " %"
        pbEpochs.Value = Math.Min(nEpoch, pbEpochs.Maximum)
        Application.DoEvents()
    End Sub

    Private Sub cmdStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        If moMatrix IsNot Nothing Then moMatrix.Quit()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>Closing is held off while a side trains.</summary>
    Private Sub frmMatrixRun_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If moMatrix IsNot Nothing Then e.Cancel = True
    End Sub

End Class
