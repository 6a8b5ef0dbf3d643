Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Training progress of the NN Score block's networks (098 CBlockScoring shows it, calls Run and
''' disposes it). Run trains the long and the short network on the block's collected samples, as
''' the long network's TrainFor allows, showing each epoch's certainty, and saves them to the
''' strategy database. Stop ends the current network's training; what it learnt so far is saved.
''' </summary>
Public Class frmNNRun

    Private moNN As CNeuralNetwork

    ''' <summary>
    ''' Trains and saves both networks for sSymbol (Nothing for global networks). A dynamic
    ''' network is trained once per window of atNN, on the samples of that window, and saved under
    ''' the window's end date. With bClose the form closes when done; otherwise it stays up with the
    ''' results until the user closes it. True when at least one network was trained.
    ''' </summary>
    Public Function Run(ByVal sUniqueID As String, ByVal sSymbol As String, ByVal atNN() As CDynamicClusterNetwork, ByVal oLongNN As CNeuralNetwork, ByVal oShortNN As CNeuralNetwork, ByVal anInputTypesLong() As Integer, ByVal anInputTypesShort() As Integer, ByVal bClose As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty
        Dim bRet As Boolean
        Dim bLong As Boolean = oLongNN.TrainFor <> CNeuralNetwork.enuTrainFor.enuShort
        Dim bShort As Boolean = oLongNN.TrainFor <> CNeuralNetwork.enuTrainFor.enuLong

        Try
            If oLongNN.Dynamic AndAlso atNN IsNot Nothing Then
                For Each oWindow As CDynamicClusterNetwork In atNN
                    If bLong Then
                        oWindow.TrainedLong = TrainNetwork(True, sUniqueID, sSymbol, oLongNN, anInputTypesLong, oWindow.StartDataCollection, oWindow.EndDataCollection)
                        bRet = bRet Or oWindow.TrainedLong
                    End If
                    If bShort Then
                        oWindow.TrainedShort = TrainNetwork(False, sUniqueID, sSymbol, oShortNN, anInputTypesShort, oWindow.StartDataCollection, oWindow.EndDataCollection)
                        bRet = bRet Or oWindow.TrainedShort
                    End If
                Next
            Else
                If bLong Then bRet = TrainNetwork(True, sUniqueID, sSymbol, oLongNN, anInputTypesLong, Date.MinValue, oLongNN.LastDate) Or bRet
                If bShort Then bRet = TrainNetwork(False, sUniqueID, sSymbol, oShortNN, anInputTypesShort, Date.MinValue, oLongNN.LastDate) Or bRet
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

    ''' <summary>
    ''' One network: its samples from dStartDate to dEndDate (all of them for a static network)
    ''' are split into training, validation and generalization sets, rescaled, learnt by batch
    ''' back-propagation and saved. False when no samples were collected.
    ''' </summary>
    Private Function TrainNetwork(ByVal bLong As Boolean, ByVal sUniqueID As String, ByVal sSymbol As String, ByVal oNN As CNeuralNetwork, ByVal anInputTypes() As Integer, ByVal dStartDate As Date, ByVal dEndDate As Date) As Boolean
        Dim sSide As String = TL(CStr(IIf(bLong, "long", "short")))
        Dim afData(,) As Single = Nothing, afTarget() As Single = Nothing
        Dim anRec() As Integer = Nothing, adDates() As Date = Nothing, asSymbol() As String = Nothing
        Dim afTrain(,) As Single = Nothing, afTrainTarget() As Single = Nothing
        Dim afValidation(,) As Single = Nothing, afValidationTarget() As Single = Nothing
        Dim afGeneralization(,) As Single = Nothing, afGeneralizationTarget() As Single = Nothing
        Dim afCertainty() As Single = Nothing, afValidationCertainty() As Single = Nothing, afGeneralizationCertainty() As Single = Nothing
        Dim nSize As Integer
        Dim nTrain As Integer
        Dim nLastEpoch As Integer

        lblStatus.Text = TL("Training the %1 network", sSide) & CStr(IIf(String.IsNullOrEmpty(sSymbol), "", " " & TL("for %1", sSymbol))) & "..."
        lblEpoch.Text = ""
        lblCertainty.Text = ""
        pbEpochs.Value = 0
        pbEpochs.Maximum = Math.Max(1, oNN.Epochs)
        Application.DoEvents()

        nSize = oNN.GetDataSetSize(sUniqueID, bLong, sSymbol, dStartDate, dEndDate)
        If nSize > 0 Then nSize = oNN.GetDataSet(sUniqueID, oNN.Inputs, afData, afTarget, anRec, adDates, asSymbol, bLong, sSymbol, dStartDate, dEndDate)
        If nSize <= 0 Then
            lblStatus.Text = TL("No %1 samples were collected to train with.", sSide)
            Return False
        End If

        nTrain = oNN.PartitionDataSet(afData, afTarget, anRec, asSymbol, adDates, afTrain, afTrainTarget, afValidation, afValidationTarget, afGeneralization, afGeneralizationTarget,
                                      nSize, Math.Min(nSize, oNN.MaxSamples), sUniqueID, bLong, sSymbol, dStartDate, dEndDate, 0)
        If anInputTypes IsNot Nothing Then oNN.SetBinArray(anInputTypes)
        oNN.RescaleDataSet(oNN.Inputs, afTrain, afTrainTarget, afValidation, afValidationTarget, afGeneralization, afGeneralizationTarget, afTrainTarget.Length, anInputTypes, False)
        If oNN.DataMining Then oNN.CreateGrid(afTrain, afTrainTarget, afTrainTarget.Length, anInputTypes, sUniqueID, bLong, sSymbol, dStartDate, dEndDate, 0)

        oNN.InitializeNetwork()
        oNN.Quit(False)
        moNN = oNN
        AddHandler oNN.BTRun, AddressOf NN_BTRun
        oNN.PerformBatchTrain(afTrain, afTrainTarget, afValidation, afValidationTarget, afGeneralization, afGeneralizationTarget,
                              afCertainty, afValidationCertainty, afGeneralizationCertainty, nLastEpoch, Not oNN.Manual, bLong, sUniqueID, sSymbol, dEndDate, 0)
        RemoveHandler oNN.BTRun, AddressOf NN_BTRun
        moNN = Nothing

        oNN.SetCertainty(nLastEpoch, afCertainty, afValidationCertainty, afGeneralizationCertainty)
        oNN.SaveNetwork(bLong, sUniqueID, sSymbol, dEndDate, 0)

        lblStatus.Text = TL("The %1 network is trained (%2 samples, %3 epochs).", sSide, afTrainTarget.Length, nLastEpoch)
        Return True
    End Function

    Private Sub NN_BTRun(ByVal nEpoch As Integer, ByVal afCertainty() As Single)
        lblEpoch.Text = TL("Epoch: ") & nEpoch
        lblCertainty.Text = TL("Certainty: ") & Format(afCertainty(nEpoch), "0.00") & " %"
        pbEpochs.Value = Math.Min(nEpoch, pbEpochs.Maximum)
        Application.DoEvents()
    End Sub

    Private Sub cmdStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        If moNN IsNot Nothing Then moNN.Quit(True)
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    ''' <summary>Closing is held off while a network trains.</summary>
    Private Sub frmNNRun_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If moNN IsNot Nothing Then e.Cancel = True
    End Sub

End Class
