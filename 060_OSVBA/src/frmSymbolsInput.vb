' A form where the user either keeps the current symbol or types one into a combo box, and the
' choice is read back through Symbol. Initialize sets the radio buttons and combo text from a
' starting symbol. The Current option's change handler enables or disables the combo. OK stores an
' empty string for Current, or the combo text otherwise. Handlers run inside the native-exception
' filter and log failures rather than throw them.
Imports EldeLin
Imports OSLanguage
Imports System.Runtime.InteropServices

Public Class frmSymbolsInput
    Inherits frmBase

    ''' <summary>
    ''' Holds the chosen symbol: cmdOK_Click writes it and callers read it back, with an empty
    ''' string meaning the current symbol.
    ''' </summary>
    Private msSymbol As String

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Calls Me.New first so the controls exist before Initialize sets them.
    ''' </summary>
    Public Sub New(ByVal sStartSymbol As String)
        Me.New()
        Initialize(sStartSymbol)
    End Sub

    Public Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Symbol = msSymbol
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msSymbol = Value
        End Set
    End Property

    ''' <summary>
    ''' A Nothing start symbol is treated as empty. A non-empty one, such as "ABC", checks Specify,
    ''' puts the text in the combo and selects all three characters so typing replaces them. An
    ''' empty one checks Current and clears the combo.
    ''' </summary>
    Friend Sub Initialize(ByVal sStartSymbol As String)
        If sStartSymbol Is Nothing Then sStartSymbol = ""

        If sStartSymbol.Length > 0 Then
            optEnterSymbol.Checked() = True
            cboSymbol.Text = sStartSymbol
            cboSymbol.SelectionStart = 0
            cboSymbol.SelectionLength = sStartSymbol.Length
            cboSymbol.Focus()
        Else
            optCurrent.Checked() = True
            cboSymbol.Text = ""
        End If
    End Sub


    ''' <summary>
    ''' Runs whenever Current is checked or unchecked, including from Initialize. The combo is
    ''' usable only under Specify, and its whole text is selected so typing replaces it.
    ''' </summary>
    Private Sub optCurrent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCurrent.CheckedChanged
        Dim sNativeInfo As String = String.Empty
        Try
            cboSymbol.Enabled = Not optCurrent.Checked
            cboSymbol.SelectionStart = 0
            cboSymbol.SelectionLength = cboSymbol.Text.Length
            cboSymbol.Focus()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub


    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Under Specify with an empty combo the result is also "", which is the same value
            ' Current produces.
            Symbol = IIf(optCurrent.Checked, "", cboSymbol.Text)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub


    ''' <summary>
    ''' Override of frmBase's hook. Each caption and tooltip string is passed through TL before it
    ''' is assigned, so changing a text means changing the literal handed to TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Symbol Input")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        Label1.Text = TL("Enter the symbol you want to run on.")
        Label2.Text = TL("You can also use the following reserved symbols: $INDEX, $SECTOR, $GROUP or $SUBGROUP")
        optCurrent.Text = TL("Current")
        optEnterSymbol.Text = TL("Specify:")

        Me.ToolTip1.SetToolTip(cmdOK, TL("Accept changes to the Symbol."))
        Me.ToolTip1.SetToolTip(cmdCancel, TL("Cancel changes to the Symbol."))
        Me.ToolTip1.SetToolTip(optCurrent, TL("Use the current symbol (default)."))
        Me.ToolTip1.SetToolTip(optEnterSymbol, TL("Specify a specific symbol to use."))
    End Sub
End Class
