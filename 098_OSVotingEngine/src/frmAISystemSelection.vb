' Implements a dialog for picking a voting system, or a system plus one of its measurements, and
' editing its parameter values, tolerance and symbol. One of the two Initialize overloads fills
' the system list and sets up the grid table; picking an entry then rebuilds the grid from a new
' system object's default parameters. Grid edits are checked before they are committed, and the OK
' button closes the dialog only when the tolerance validates. The caller then reads GetValues,
' which turns any min:max:step values into one system object per combination. mdtParameters is
' shared by the grid, DisplayParameters and GetValues, so row i must stay parameter i.
Option Strict On
Option Explicit On 
Imports System.Data
Imports System.Math
Imports EldeLin
Imports OSUtility.COSUtility
Imports OSConsensusMatrixSolver.COSConsensusMatrixSolver
Imports OSGraphs.COSGraphs
Imports OSStops.COSStops
Imports EldeLin.CModuleBase
Imports EldeLin.CPairwiseBase
Imports EldeLin.CHierarchyBase
Imports EldeLin.CScreenBase
Imports EldeLin.CSystemBase

Friend Class frmAISystemSelection
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Backs the parameter grid with one row per system parameter, in parameter order. Both columns
    ''' hold text, so a range such as 0:1:0.25 can be stored.
    ''' </summary>
    Private mdtParameters As DataTable
    ''' <summary>
    ''' Holds the symbol chosen in the symbol dialog; GetValues returns an empty string while this
    ''' is Nothing.
    ''' </summary>
    Private msSymbol As String
    ''' <summary>
    ''' When True, a parameter value may be a min:max:step range instead of a single number.
    ''' </summary>
    Private mbAllowRange As Boolean

    Protected Overrides Sub TranslateForm()
        lblSystem.Text = TL("System:")
        lblTolerance.Text = TL("Tolerance:")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmbSystems, TL("Select a system."))
        ToolTip1.SetToolTip(txtTolerance, TL("Set a tolerance for the system."))
        ToolTip1.SetToolTip(tdbParameters, TL("Edit system parameters."))
    End Sub

    ''' <summary>
    ''' Each handler wraps its work the same way: if modOTError.FilterNativeException accepts an
    ''' exception, it is logged together with the native details written into lsError. Here a failed
    ''' validation leaves the dialog open with no result set.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim lsError As String = String.Empty

        Try
            If ValidateInput() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), lsError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsError, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim lsError As String = String.Empty

        Try
            Me.Close()
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), lsError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsError, True)
        End Try
    End Sub

    Private Sub cmbSystems_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSystems.SelectedValueChanged
        Dim lsError As String = String.Empty

        Try
            ' Rebuilds the grid rows from the defaults of the newly chosen entry, so any values
            ' typed for the previous system are dropped.
            DisplayParameters(cmbSystems.Text)
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), lsError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsError, True)
        End Try
    End Sub

    Private Sub tdbParameters_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbParameters.BeforeColUpdate
        Dim lsError As String = String.Empty

        Dim iPosition As Integer
        Dim sFields As String
        Dim asFields() As String
        Dim bInvalidRange As Boolean

        Try
            Dim lsField As String = e.Column.DataColumn.DataField
            sFields = tdbParameters.Columns(e.ColIndex).Text

            ' With ranges allowed, text holding a colon past its first character must split into
            ' exactly three numeric parts, for example "0:1:0.25". Text starting with a colon
            ' falls to the single-number check and fails.
            If mbAllowRange Then
                If sFields.IndexOf(":"c) > 0 Then
                    asFields = sFields.Split(CChar(":"))

                    If asFields.Length <> 3 Then
                        bInvalidRange = True
                    End If

                    If Not bInvalidRange Then
                        For iPosition = 0 To asFields.Length - 1
                            If Not IsNumeric(asFields(iPosition).Trim()) Then
                                bInvalidRange = True
                                Exit For
                            End If
                        Next iPosition
                    End If
                Else
                    bInvalidRange = Not IsNumeric(sFields.Trim())
                End If
            Else
                ' Without ranges, the text must pass the grid type check for the column and must
                ' also be numeric.
                bInvalidRange = Not (OSUtility.CGrid.ValidateGridData(e, mdtParameters.Columns.Item(lsField).DataType, sFields)) OrElse Not IsNumeric(sFields.Trim())
            End If

            If bInvalidRange Then
                ' The update is not cancelled; instead the cell text is set back to the value it
                ' held before the edit.
                tdbParameters.Columns(e.ColIndex).Text = CType(e.OldValue, String)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), lsError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsError, True)
        End Try
    End Sub

    Private Sub cmdSymbol_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSymbol.Click
        Dim lsError As String = String.Empty

        Try
            ' The dialog opens with the current symbol, and only an OK result replaces it.
            Dim dlgSymbol As New OSVBA.frmSymbolsInput(msSymbol)

            If dlgSymbol.ShowDialog() = Windows.Forms.DialogResult.OK Then
                msSymbol = dlgSymbol.Symbol
            End If

            dlgSymbol.Close()
            dlgSymbol.Dispose()
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), lsError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lsError, True)
        End Try
    End Sub

    Public Overloads Sub Initialize(ByVal bAllowRange As Boolean)
        'Called when form is used to add a new system
        InitializeDataTable()
        InitializeSystems()
        mbAllowRange = bAllowRange
    End Sub

    Public Overloads Sub Initialize(ByVal sSystem As String, ByVal oSystem As CSystemBase, ByVal nTolerance As Integer, ByVal sSymbol As String, ByVal bAllowRange As Boolean)
        'Called when form is used to edit an existing system
        Dim iParameter As Integer
        Dim drvData As DataView
        Dim drvRow As DataRowView

        InitializeDataTable()
        InitializeSystems()

        ' The table is cleared after the name is set, so any defaults loaded by a selection change
        ' are replaced by the passed system's current values.
        cmbSystems.Text = sSystem

        mdtParameters.Clear()
        drvData = New DataView(mdtParameters)

        tdbParameters.SetDataBinding(drvData, "", True)

        ' Rows are added through the view and committed with EndEdit, so they land in
        ' mdtParameters in parameter-index order.
        For iParameter = 0 To oSystem.NumParameters - 1
            drvRow = drvData.AddNew()
            drvRow.Item("Parameter") = oSystem.ParameterName(iParameter)
            drvRow.Item("Value") = oSystem.ParameterValue(iParameter)
            drvRow.EndEdit()
        Next iParameter

        txtTolerance.Text = CStr(nTolerance)
        msSymbol = sSymbol
        mbAllowRange = bAllowRange


    End Sub

    Private Sub InitializeSystems()
        Dim lsKey As String
        Dim iSys As Integer
        Dim iAlt As Integer
        Dim oSys As CSystemBase = Nothing

        cmbSystems.Items.Clear()

        ' Each system key is followed by one entry per measurement, named key.measurement. For
        ' example, a system "S" with measurements "M1" and "M2" adds "S", "S.M1" and "S.M2";
        ' GetProgID resolves both forms.
        For iSys = 0 To gcolAllSystems.Count - 1
            lsKey = CStr(gcolAllSystems.GetKey(iSys))

            oSys = CVotingEngineLib.CreateSystemObject(CStr(gcolAllSystems(lsKey)))

            cmbSystems.Items.Add(lsKey)

            For iAlt = 0 To oSys.NumMeasurements - 1
                cmbSystems.Items.Add(lsKey & "." & oSys.MeasurementName(iAlt))
            Next iAlt

        Next iSys

        If cmbSystems.Items.Count > 0 Then
            ' Selecting the first entry lets the grid show that entry's parameters as soon as the
            ' dialog opens.
            cmbSystems.SelectedIndex = 0
        End If
    End Sub

    Private Sub InitializeDataTable()
        Dim aColumns(0) As DataColumn
        ' Locking the Parameter column leaves only Value editable in the grid.
        tdbParameters.Splits(0).DisplayColumns("Parameter").Locked = True
        mdtParameters = New DataTable("Parameters")

        mdtParameters.Columns.Add("Parameter", Type.GetType("System.String"))
        mdtParameters.Columns.Add("Value", Type.GetType("System.String"))
    End Sub

    'This function takes the sSystem value (which may reflect a range of values 
    'instead of an actual value) and expands it into an array of system objects.  The number
    'of system (member) objects in the array depends on the combination of ranges
    'and the actual range of values.  For example, for a system with 2 parameters, the first
    'with a range of 0.0 to 1.0 and the second with a range of 0.0 to 0.25, each with a slide
    'of 0.25, the resulting system object array will have 10 members containing the following combinations:
    
    '(0.00, 0.00)
    '(0.00, 0.25)
    
    '(0.25, 0.00)
    '(0.25, 0.25)
    
    '(0.50, 0.00)
    '(0.50, 0.25)

    '(0.75, 0.00)
    '(0.75, 0.25)

    '(1.00, 0.00)
    '(1.00, 0.25)

    Public Sub GetValues(ByRef sSystem As String, ByRef aoSystems() As CSystemBase, ByRef nTolerance As Integer, ByRef sSymbol As String)
        Dim oData As DataView
        Dim sKey As String
        Dim sValue As String

        Dim iParameter As Integer

        Dim iSys As Integer
        Dim bRanges As Boolean
        Dim iRangeItem As Integer
        Dim iMem As Integer = 0
        Dim sRange() As String
        Dim aLastMin(), aLastMax(), aSlideValue(), aStartValue() As Single
        Dim abIsRange() As Boolean
        Dim sLastValue As Decimal
        Dim iTotLoop As Integer
        Dim iLoop As Integer
        Dim aoSys() As CSystemBase
        Dim oSys As CSystemBase
        Dim oTempSys As CSystemBase

        oData = New DataView(mdtParameters)

        sSystem = cmbSystems.Text
        ' CInt relies on ValidateInput having already accepted this text when OK was pressed.
        nTolerance = CInt(txtTolerance.Text)

        If msSymbol Is Nothing Then
            sSymbol = ""
        Else
            sSymbol = msSymbol
        End If

        ' This first object is the seed: it receives each parameter's single value, or the range
        ' minimum for range parameters.
        oTempSys = CVotingEngineLib.CreateSystemObject(GetProgID(sSystem))

        ReDim aLastMin(oTempSys.NumParameters - 1)
        ReDim aLastMax(oTempSys.NumParameters - 1)
        ReDim aSlideValue(oTempSys.NumParameters - 1)
        ReDim aStartValue(oTempSys.NumParameters - 1)
        ReDim abIsRange(oTempSys.NumParameters - 1)

        'For each parameter, check if it contains a range
        For iParameter = 0 To oTempSys.NumParameters - 1
            ' Rows are read by index, so the table rows must match the parameter order of the
            ' system built from sSystem.
            sValue = mdtParameters.Rows(iParameter).Item("Value").ToString()
            If mbAllowRange AndAlso sValue.IndexOf(":"c) > 0 Then
                sRange = sValue.Split(CChar(":"))

                ' Only the first three parts are used, as min, max and step.
                If sRange.Length > 2 Then 'there is a range for this parameter
                    bRanges = True
                    abIsRange(iParameter) = True
                    aLastMin(iParameter) = CType(sRange(0), Single)
                    aLastMax(iParameter) = CType(sRange(1), Single)
                    aSlideValue(iParameter) = CType(sRange(2), Single)
                    aStartValue(iParameter) = aLastMin(iParameter)
                Else
                    abIsRange(iParameter) = False
                    aStartValue(iParameter) = CType(sValue, Single)
                End If

            Else
                abIsRange(iParameter) = False
                aStartValue(iParameter) = CType(mdtParameters.Rows(iParameter).Item("Value"), Single)
            End If
            oTempSys.ParameterValue(iParameter) = aStartValue(iParameter)
        Next iParameter

        'If there are range values in the system, expand the system into
        'the array of system (member) objects
        If bRanges Then
            ' Each pass of the outer loop expands only the first parameter still marked as a
            ' range. Every member of the current array is multiplied by that parameter's values,
            ' and all other parameters are copied from the member being multiplied.
            ReDim aoSystems(0)
            aoSystems(0) = oTempSys
            Do
                For iParameter = 0 To oTempSys.NumParameters - 1
                    ' The counter is reset once per parameter, not per member, so aoSys collects
                    ' the members made from every iMem into one array.
                    iRangeItem = 0
                    If abIsRange(iParameter) Then 'create a range of values
                        For iMem = 0 To aoSystems.Length - 1 'multiply the existing array of system objects

                            ' Decimal accumulation keeps the step sum exact. For example, start 0,
                            ' step 0.25, max 1 gives 0, 0.25, 0.5, 0.75 and 1.0; then 1.25 exceeds
                            ' the max and the loop stops with five values.
                            sLastValue = CDec(aStartValue(iParameter))

                            'create the needed number of system (member) objects
                            Do

                                oSys = CVotingEngineLib.CreateSystemObject(GetProgID(sSystem))

                                'copy the original values for each system (member) object
                                For iLoop = 0 To aoSystems(iMem).NumParameters - 1
                                    If iParameter = iLoop Then
                                        oSys.ParameterValue(iLoop) = sLastValue
                                    Else
                                        oSys.ParameterValue(iLoop) = aoSystems(iMem).ParameterValue(iLoop)
                                    End If
                                Next iLoop

                                ReDim Preserve aoSys(iRangeItem)
                                aoSys(iRangeItem) = oSys

                                iRangeItem = iRangeItem + 1
                                ' The call ends once one pass has made more than 100 members,
                                ' leaving aoSystems as the previous pass's array. A zero step
                                ' repeats the same value until this cap is reached, and because
                                ' the loop tests at its end, a min above the max still yields one
                                ' member.
                                If iRangeItem > 100 Then
                                    Exit Sub
                                End If
                                sLastValue = sLastValue + CDec(aSlideValue(iParameter))
                            Loop Until sLastValue > aLastMax(iParameter)
                        Next iMem

                        ' Clearing the flag marks this parameter as expanded, and Exit For ensures
                        ' only one parameter is expanded per pass.
                        abIsRange(iParameter) = False
                        Exit For

                    End If
                Next iParameter

                bRanges = False
                For iParameter = 0 To oTempSys.NumParameters - 1
                    bRanges = bRanges OrElse abIsRange(iParameter)
                Next iParameter

                ' The expanded array becomes the base that the next range parameter multiplies.
                aoSystems = aoSys

            Loop While bRanges
        Else
            ' Without ranges, the result is the single seed object filled with the grid values.
            ReDim Preserve aoSystems(0)
            aoSystems(0) = oTempSys
        End If

    End Sub

    'Makes sure that the tolerance value is valid (a non-negative numeric value)
    'Returns true if valid, false otherwise

    Private Function ValidateInput() As Boolean
        Dim bReturn As Boolean

        If Len(Trim(txtTolerance.Text)) > 0 Then
            ' Decimal text passes this check and is rounded by CInt, for example "2.5" becomes 2,
            ' so small negatives such as "-0.4" round to 0 and are accepted.
            If Not IsNumeric(Trim(txtTolerance.Text)) OrElse CInt(txtTolerance.Text) < 0 Then
                MsgBox(TL("The tolerance value needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
            Else
                bReturn = True
            End If
        Else
            ' Empty tolerance text fails validation.
            MsgBox(TL("The tolerance value needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
        End If

        Return bReturn

    End Function

    Private Sub DisplayParameters(ByVal sName As String)
        Dim oSys As CSystemBase
        Dim iParameter As Integer
        Dim drvData As DataView
        Dim drvRow As DataRowView

        drvData = New DataView(mdtParameters)

        ' An empty name leaves both the table and the binding untouched.
        If Len(sName) <> 0 Then

            tdbParameters.SetDataBinding(drvData, "", True)

            ' A new object supplies the parameter names and their default values for the chosen
            ' entry.
            oSys = CVotingEngineLib.CreateSystemObject(GetProgID(sName))

            mdtParameters.Clear()
            For iParameter = 0 To oSys.NumParameters - 1
                drvRow = drvData.AddNew()
                drvRow.Item("Parameter") = oSys.ParameterName(iParameter)
                drvRow.Item("Value") = oSys.ParameterValue(iParameter)
                drvRow.EndEdit()
            Next iParameter
        End If
    End Sub

    Private Function GetProgID(ByVal sName As String) As String
        Dim sModel As String
        Dim iSys As Integer

        'Check for alternative

        If gcolAllSystems.Contains(sName) Then
            ' An exact system key maps straight to its stored ProgID.
            GetProgID = CStr(gcolAllSystems(sName))
        Else
            'sName may contains measurement name
            For iSys = 0 To gcolAllSystems.Count - 1
                ' For key.measurement entries, when IsMeasurement reports a match, sModel is used
                ' as the key to look up the ProgID.
                If IsMeasurement(CStr(gcolAllSystems.GetKey(iSys)), sName, sModel, Nothing) Then
                    GetProgID = CStr(gcolAllSystems.Item(sModel))
                    Exit Function
                End If
            Next iSys

            ' When no key or measurement matches, an empty ProgID is returned.
            GetProgID = vbNullString
        End If
    End Function
End Class
