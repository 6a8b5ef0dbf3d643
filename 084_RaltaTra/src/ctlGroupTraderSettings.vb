' Builds one label-and-editor row for each public field of TypeGroupTraderSettings by reflection,
' and reads the values back the same way. Initialize lays the rows out from top to bottom and
' stores each editor under its field name. GetSettings walks the same fields and skips any that
' have no editor. String fields are picked from the captions but hold the matching entry of
' asField, so Initialize must run before GetSettings, and asField must line up with asCaption by
' index.
Imports System.Reflection

''' <summary>
''' The settings page of one group kind (groups or ETFs) in frmGroupTraderSettings: one editor a field of
''' TypeGroupTraderSettings (the sort and calculation fields picked from the captions given, numbers, yes/no options).
''' </summary>
Public Class ctlGroupTraderSettings
    Inherits UserControl

    ''' <summary>
    ''' Keyed by field name. GetSettings finds each field's editor only through this map.
    ''' </summary>
    Private ReadOnly moEditors As New Dictionary(Of String, Control)
    ''' <summary>
    ''' Kept so that a combo's selected index can be turned back into the field value stored at that
    ''' index.
    ''' </summary>
    Private masField() As String
    Private mbETF As Boolean

    Public Sub Initialize(ByVal asField() As String, ByVal asCaption() As String, ByVal nNumFields As Integer, _
                          ByVal tSettings As EldeLin.TypeGroupTraderSettings, ByVal bETF As Boolean)
        ' Clearing both collections lets Initialize run again without leaving the rows of a
        ' previous call behind.
        Controls.Clear()
        moEditors.Clear()
        masField = asField
        mbETF = bETF
        Dim nTop As Integer = 4
        Dim oBoxed As Object = tSettings
        For Each oField As FieldInfo In GetType(EldeLin.TypeGroupTraderSettings).GetFields()
            ' The label is the field name without its first character, so a field named xAbc shows
            ' as Abc.
            Dim oLabel As New Label With {.Text = oField.Name.Substring(1), .Left = 4, .Top = nTop + 3, .Width = 170}
            Dim oEditor As Control
            Dim oValue As Object = oField.GetValue(oBoxed)
            If oField.FieldType Is GetType(String) Then
                Dim oCombo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                ' Only the first nNumFields captions are offered. If no asField entry equals the
                ' current value, the combo has no selection and GetSettings leaves that field
                ' unchanged.
                For i As Integer = 0 To nNumFields - 1
                    oCombo.Items.Add(asCaption(i))
                    If asField(i) = CStr(oValue) Then oCombo.SelectedIndex = i
                Next
                oEditor = oCombo
            ElseIf oField.FieldType Is GetType(Boolean) Then
                oEditor = New CheckBox With {.Checked = CBool(oValue)}
            ElseIf oField.FieldType.IsEnum Then
                Dim oCombo As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                oCombo.Items.AddRange([Enum].GetNames(oField.FieldType))
                oCombo.SelectedItem = [Enum].GetName(oField.FieldType, oValue)
                oEditor = oCombo
            Else
                ' Any field type not handled above gets a number box limited to 0 through 100000,
                ' with 2 decimals for Single and none otherwise.
                oEditor = New NumericUpDown With {.Minimum = 0, .Maximum = 100000, .DecimalPlaces = CInt(IIf(oField.FieldType Is GetType(Single), 2, 0)), .Value = CDec(oValue)}
            End If
            oEditor.SetBounds(180, nTop, 150, 22)
            Controls.Add(oLabel)
            Controls.Add(oEditor)
            moEditors(oField.Name) = oEditor
            ' Rows are 26 pixels apart (tops 4, 30, 56, ...), and the control's height ends 4
            ' pixels below the last row.
            nTop += 26
        Next
        Height = nTop + 4
    End Sub

    Public Sub GetSettings(ByRef tSettings As EldeLin.TypeGroupTraderSettings)
        ' SetValue changes this one boxed object, and the final CType copies the result back into
        ' the ByRef argument.
        Dim oBoxed As Object = tSettings
        For Each oField As FieldInfo In GetType(EldeLin.TypeGroupTraderSettings).GetFields()
            Dim oEditor As Control = Nothing
            If Not moEditors.TryGetValue(oField.Name, oEditor) Then Continue For
            If oField.FieldType Is GetType(String) Then
                Dim nIndex As Integer = CType(oEditor, ComboBox).SelectedIndex
                If nIndex >= 0 Then oField.SetValue(oBoxed, masField(nIndex))
            ElseIf oField.FieldType Is GetType(Boolean) Then
                oField.SetValue(oBoxed, CType(oEditor, CheckBox).Checked)
            ElseIf oField.FieldType.IsEnum Then
                ' The combo holds the enum member's name, which Parse turns back into its value.
                oField.SetValue(oBoxed, [Enum].Parse(oField.FieldType, CStr(CType(oEditor, ComboBox).SelectedItem)))
            Else
                oField.SetValue(oBoxed, Convert.ChangeType(CType(oEditor, NumericUpDown).Value, oField.FieldType))
            End If
        Next
        tSettings = CType(oBoxed, EldeLin.TypeGroupTraderSettings)
    End Sub
End Class
