' A dialog for adding one numeric filter parameter. It takes a name plus minimum, maximum,
' increment and default values, and the fields start out filled with a period range. The caller
' must pass the parameters table and filter name through Initialize before OK is pressed, because
' the uniqueness check reads both. On OK, ValidateInput runs its checks in order, and only when
' all pass is DialogResult set to OK and the form closed. The caller then reads the entered values
' through GetValues.
Imports EldeLin
Imports OSVBA
Imports OSUtility
Imports OSVotingEngine.CBlockFilter

Friend Class frmFilterParameters
    Inherits frmBase

    Private mdtParams As DataTable
    Private msFilterName As String

    ''' <summary>
    ''' Defaults are kept as strings because they go straight into text boxes. Stepping from 6 by 4
    ''' reaches 22 exactly (6, 10, 14, 18, 22), and the default 14 sits in the middle.
    ''' </summary>
    Private MINVALUE As String = "6"
    Private MAXVALUE As String = "22"
    Private INCREMENT As String = "4"
    Private DEFAULTVALUE As String = "14"

    Private PARAMNAME As String = "Period"

    Sub New()

        MyBase.New()
        InitializeComponent()

        InitControls()
    End Sub

    Private Sub InitControls()

        txtMinValue.Text = MINVALUE
        txtMaxValue.Text = MAXVALUE
        txtIncrement.Text = INCREMENT
        txtDefault.Text = DEFAULTVALUE

        txtName.Text = PARAMNAME
    End Sub

    ''' <summary>
    ''' Stores the table and filter name that IsUniqueName later uses. It has to be called before
    ''' the user can press OK.
    ''' </summary>
    Public Sub Initialize(ByVal dtParams As DataTable, ByVal sFilterName As String)
        mdtParams = dtParams
        msFilterName = sFilterName
    End Sub


    Private Function ValidateInput() As Boolean
        If Me.txtName.Text.Trim().Length = 0 Then
            MsgBox(TL("Please enter a valid name !"), MsgBoxStyle.Exclamation, TL("Invalid Name"))
            Return False
        End If

        If Not OSVBA.CIDE.IsValidNETName(Me.txtName.Text) Then
            MsgBox(TL("Enter a valid Name!" & vbCrLf &
                      TL("Only letters, digits and ""_"" are allowed, and it has to start with a letter")), MsgBoxStyle.Exclamation, TL("Invalid Name"))
            Return False
        End If

        If Not CheckTextBox(Me.txtMinValue, "Min Value") Then
            Return False
        End If

        If Not CheckTextBox(Me.txtMaxValue, "Max Value") Then
            Return False
        End If

        If Not CheckTextBox(Me.txtIncrement, "Increment Value") Then
            Return False
        End If

        If Not CheckTextBox(Me.txtDefault, "Default Value") Then
            Return False
        End If

        If Not IsUniqueName(Me.txtName.Text.Trim()) Then
            MsgBox(TL("Please enter a unique parameter name!"), MsgBoxStyle.Exclamation, TL("Duplicated parameter name"))
            Return False
        End If

        If CheckIterations(CSng(txtMaxValue.Text), CSng(txtMinValue.Text), CSng(txtIncrement.Text)) = False Then Return False

        Return True
    End Function

    ''' <summary>
    ''' The text is trimmed before the IsNumeric test, so " 12 " passes and "1a" fails. A failure
    ''' shows a message naming sItem.
    ''' </summary>
    Private Function CheckTextBox(ByVal oTextBox As TextBox, ByVal sItem As String) As Boolean
        Dim bResult As Boolean

        bResult = False

        If IsNumeric(oTextBox.Text.Trim()) Then

            bResult = True

        End If

        If Not bResult Then
            MsgBox(TL("Enter a valid Number for " & sItem & "!"), MsgBoxStyle.Exclamation, TL("Invalid value"))
            Return False
        End If

        Return True
    End Function

    Private Function IsUniqueName(ByVal sName As String) As Boolean
        Dim oRows() As DataRow
        Dim sSearchString As String
        Dim N As Integer

        ' We search the parameters table for rows
        ' that have the given filter name
        sSearchString = "Name ='" & SQLFixup(msFilterName.Trim()) & "'"
        oRows = mdtParams.Select(sSearchString)
        If oRows Is Nothing Then
            ' No data loaded yet
            Return True
        Else
            For N = 0 To oRows.Length - 1
                ' vbTextCompare makes the match case-insensitive, so "period" clashes with an
                ' existing "Period".
                If StrComp(sName, oRows(N)("ParameterName"), vbTextCompare) = 0 Then
                    ' We found a row with the same ParameterName
                    Return False
                End If
            Next
        End If

        ' Name is unique
        Return True
    End Function

    ''' <summary>
    ''' Converts the text boxes with CSng and does no checking of its own. It is meant to be read
    ''' after the dialog has closed with OK, when ValidateInput has accepted the values.
    ''' </summary>
    Public Function GetValues() As FilterParameters

        Dim FP As FilterParameters
        FP = New FilterParameters(Me.txtName.Text.Trim())
        FP.sFilterName = Me.msFilterName.Trim()
        FP.fDefault = CSng(Me.txtDefault.Text.Trim())
        FP.fIncrement = CSng(Me.txtIncrement.Text.Trim())
        FP.fMax = CSng(Me.txtMaxValue.Text.Trim())
        FP.fMin = CSng(Me.txtMinValue.Text.Trim())

        Return FP
    End Function

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Dim sErrorString As String = String.Empty
        Try
            Me.Close()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorString, True)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click
        Dim sErrorString As String = String.Empty
        Try
            If ValidateInput() Then

                ' DialogResult is set before Close so a ShowDialog caller sees OK. Cancel leaves
                ' the result at its default.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK

                Me.Close()

            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorString)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorString, True)
        End Try

    End Sub

    ''' <summary>
    ''' Overrides the base form's hook and sets the form caption, labels, buttons and tooltips
    ''' through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Add Filter Parameter")
        lblDefault.Text = TL("Default")
        lblIncrement.Text = TL("Increment")
        lblMaxValue.Text = TL("Max Value")
        lblMinValue.Text = TL("Min Value")
        lblName.Text = TL("Parameter")
        cmdCancel.Text = TL("&Cancel")
        cmdOK.Text = TL("&OK")
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel the changes"))
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes"))
        ToolTip1.SetToolTip(txtName, TL("Enter parameter name"))
        ToolTip1.SetToolTip(txtMinValue, TL("Enter minimum value"))
        ToolTip1.SetToolTip(txtMaxValue, TL("Enter maximum value"))
        ToolTip1.SetToolTip(txtIncrement, TL("Enter increment value"))
        ToolTip1.SetToolTip(txtDefault, TL("Enter default value"))
    End Sub
End Class
