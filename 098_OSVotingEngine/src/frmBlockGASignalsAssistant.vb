' Reads what a genetic algorithm block in a strategy file has trained, shows it in one label, and
' grows that label's height so the wrapped text fits. The constructor calls SetupInfo before
' AdjustLabelHeight, because the height is worked out from the text that SetupInfo writes.
' TranslateForm supplies the localized captions, and the OK button closes the form, logging any
' exception that passes the native-exception filter.
Imports EldeLin.modLocalize

Public Class frmBlockGASignalsAssistant
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Shows what the GA Signals block of the strategy file sPath (block sUniqueID) has trained.
    ''' </summary>
    Public Sub New(ByVal sPath As String, ByVal sUniqueID As String)
        InitializeComponent()

        SetupInfo(sPath, sUniqueID)
        ' The label's current width is the width the text is wrapped to, so the height is only
        ' right for that width.
        AdjustLabelHeight(lblInformation.Width, lblInformation)
    End Sub

#Region "Private Methods"

    Private Sub AdjustLabelHeight(fAreaWidth As Single, oLabel As Label)

        Dim oGraphics As Graphics = CreateGraphics()
        Dim oAdjustHeight As SizeF

        Dim sLabelText As String = oLabel.Text
        Dim sLineText As String = ""

        Dim sCurWord As String = ""
        Dim sCurLetter As String = ""

        Dim iNumOfLines As Integer = 1
        Dim iPosSpace As Integer = 0
        Dim iPosCrLf As Integer = 0

        Dim sLineArray(0) As String
        ' Empty text gives a zero height, and the Graphics is disposed here because the Dispose at
        ' the end is skipped by the early exit.
        If Len(oLabel.Text) = 0 Then
            oLabel.Height = 0
            oGraphics.Dispose()
            Exit Sub
        End If

        ' Every line is taken to be as tall as this one measured sample, so the final height is
        ' the line count times this height.
        oAdjustHeight = oGraphics.MeasureString("TEST STRING", oLabel.Font)
        Do While sLabelText <> ""
            sCurWord = ""
            ' find out next space and next vbcrlf
            iPosSpace = InStr(sLabelText, " ")
            ' InStr is 1-based and returns 0 when there is no match, which the branches below test
            ' for.
            iPosCrLf = InStr(sLabelText, vbCrLf)
            ' is the next space closer as the next crlf
            If iPosSpace <> 0 And (iPosSpace < iPosCrLf Or iPosCrLf = 0) Then
                ' copy until the first space
                sCurWord = Mid(sLabelText, 1, iPosSpace)
                ' The word keeps its trailing space, and the RTrim calls in later measurements
                ' ignore it.
                sLabelText = Mid(sLabelText, iPosSpace + 1)
                ' is the next vbcrlf closer as the next space
            ElseIf iPosCrLf <> 0 And (iPosCrLf < iPosSpace Or iPosSpace = 0) Then
                ' A line break ends the current line, and one more line is counted if the text up
                ' to the break would not fit.
                iNumOfLines = iNumOfLines + 1
                ReDim Preserve sLineArray(sLineArray.GetLength(0))
                sLineArray(sLineArray.GetLength(0) - 1) = sLineText
                ' does the text in the line fit inside the line
                If oGraphics.MeasureString(sLineText & Mid(sLabelText, 1, iPosCrLf - 1), oLabel.Font).Width > fAreaWidth Then
                    iNumOfLines = iNumOfLines + 1
                End If
                sLineText = ""
                sCurWord = ""
                ' Skips the two characters of vbCrLf.
                sLabelText = Mid(sLabelText, iPosCrLf + 2)
            Else
                ' no spaces or vbcrlf left in text
                sCurWord = sLabelText
                sLabelText = ""
            End If

            ' does the text fit in linearray with the word added
            If oGraphics.MeasureString(RTrim(sLineText & sCurWord), oLabel.Font).Width <= fAreaWidth Then
                sLineText = sLineText & sCurWord
            Else
                ' does the current word fit in a label line
                If oGraphics.MeasureString(RTrim(sCurWord), oLabel.Font).Width > fAreaWidth Then
                    sCurLetter = ""
                    ' A word wider than a whole line is split one character at a time, counting a
                    ' line whenever the next character overflows, and the rest becomes the current
                    ' line.
                    For iCounter As Integer = 0 To sCurWord.Length - 1
                        sCurLetter = sCurLetter & CStr(sCurWord.Chars(iCounter))
                        If oGraphics.MeasureString(RTrim(sCurLetter), oLabel.Font).Width > fAreaWidth Then
                            ReDim Preserve sLineArray(sLineArray.GetLength(0))
                            sLineArray(sLineArray.GetLength(0) - 1) = Mid(sCurLetter, 1, Len(sCurLetter) - 1)
                            iNumOfLines = iNumOfLines + 1
                            sCurLetter = CStr(sCurWord.Chars(iCounter))
                        End If
                    Next
                    sLineText = sCurLetter
                Else
                    ' curword fits into a whole line
                    ReDim Preserve sLineArray(sLineArray.GetLength(0))
                    sLineArray(sLineArray.GetLength(0) - 1) = sLineText
                    iNumOfLines = iNumOfLines + 1
                    sLineText = sCurWord
                End If
            End If
        Loop
        ' adjust the height of the label
        oLabel.Height = CInt(iNumOfLines * oAdjustHeight.Height)
        oGraphics.Dispose()

    End Sub

    Private Sub SetupInfo(ByVal sPath As String, ByVal sUniqueID As String)

        Dim oGA As New OSGeneticAlgorithmSolver.CGeneticAlgorithm()
        Dim bKBOutput As Boolean, bModelLog As Boolean, bTimeHorizonFilter As Boolean
        Dim sKBStartDate As String = "", sKBEndDate As String = ""
        Dim sModelLogStart As String = ""

        ' Path and Name are set before CheckKBs so it reads the right file and block.
        oGA.Path = sPath
        oGA.Name = sUniqueID

        Dim dtDateTimeLastRunTime As DateTime = Nothing
        Dim lNumOfIterationsRun As Integer = 0
        Dim lNumOfObs As Integer = 0

        oGA.CheckKBs(dtDateTimeLastRunTime, bKBOutput, bModelLog, bTimeHorizonFilter, sKBStartDate, sKBEndDate, sModelLogStart, lNumOfIterationsRun, lNumOfObs)

        ' When both dates are empty, the algorithm is reported as not run; otherwise the dates are
        ' separated by a blank line.
        If sKBStartDate.Length = 0 And sKBEndDate.Length = 0 Then
            lblInformation.Text = TL("The Genetic Algorithm was not run yet.")
        Else
            lblInformation.Text = sKBStartDate & vbCrLf & vbCrLf & sKBEndDate & vbCrLf & sModelLogStart
        End If

    End Sub

#End Region

    Protected Overrides Sub TranslateForm()

        Me.Text = TL("Assistant for Genetic Algorithm")

        Me.lblTitle.Text = TL("Genetic Algorithm")

        Me.cmdOK.Text = TL("&OK")

    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        Dim sErrorDescription As String = String.Empty

        Try

            Me.Close()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorDescription) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorDescription, True)
        End Try

    End Sub
End Class
