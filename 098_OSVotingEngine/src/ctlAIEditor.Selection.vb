' Reads and changes the selection state of the inputs listed in the tdbAIEditor grid. GetSelection
' turns the selected grid rows into a sorted array of input numbers. It widens a single
' frequency-domain gene to every row that shares its FDParent. GrayOutInputs needs that sorted
' form for its binary search, and RemoveInputs needs it for its index offset. Both methods write
' into matInputs, using each input's Number as its array index, and RemoveInputs rebuilds the grid
' through InitData afterwards. Each method logs exceptions accepted by
' modOTError.FilterNativeException instead of rethrowing them.
Imports System.Data
Imports EldeLin
Partial Public Class ctlAIEditor
    Inherits EldeLin.ctlBase

#Region " Component Designer generated code "

#End Region

#Region " Data Members "

#Region " Events "

    Public Delegate Sub AddGeneToKBsEventHandler(ByVal nType As OSUtility.enuAIMeasurementType)

    Public Delegate Sub AddInputEventHandler(ByVal anInputs() As OSUtility.TypeInput)

    Public Delegate Sub AddNewInputEventHandler(ByVal bSetDirtyFlag As Boolean)

    Public Delegate Sub DeleteInputsEventHandler(ByVal anDeleteInput() As Integer)

    Public Delegate Sub DeleteKBsEventHandler(ByVal bDeleteSamples As Boolean, ByVal bDeleteRules As Boolean)

    Friend Delegate Sub DisableFrequencyDomainEventHandler(ByRef anDisableGenes() As Integer)

    Friend Delegate Sub EditInputEventHandler(ByVal nInput As Integer, ByVal tInput As OSUtility.TypeInput, _
    ByVal nSignalNew As OSUtility.enuAISignalType)

    Public Delegate Sub GetCannedSettingsEventHandler(ByRef atCannedSettings As OSGeneticAlgorithmSolver.CGeneticAlgorithm.TypeGALookup)

    ''' <summary>
    ''' bTrained is ByRef so a handler can pass its answer back to the code that raises the event.
    ''' </summary>
    Friend Delegate Sub IsTrainedEventHandler(ByRef bTrained As Boolean)

    Friend Delegate Sub RemoveGeneFromKBsEventHandler(ByVal nGene As Integer, ByVal bLong As Boolean)

    Public Delegate Sub RemoveListOfInputsEventHandler()

    Friend Delegate Sub SelectedInputChangedEventHandler()

#End Region 'Events

#End Region 'Data Members

#Region " Methods "

    ''' <summary>
    ''' bFrequencyDomain is only ever set to True and bRequired is only assigned from the row's Req
    ''' column, so both keep the caller's values unless a frequency-domain row is selected. That
    ''' happens only for the genetic-algorithm type with mbDataFilters off. A frequency-domain row
    ''' selected together with any other row shows a message and returns Nothing; an empty selection
    ''' or a caught exception also returns Nothing.
    ''' </summary>
    Public Function GetSelection(ByRef bFrequencyDomain As Boolean, ByRef bRequired As Boolean) As Integer()
        Dim sMsg As String = String.Empty
        Try

            ' anInputNumbers is sized to the whole selection and later trimmed to nCount, because
            ' selected positions outside mdvAIEditor are skipped; for example, rows 2 and 5
            ' holding numbers 12 and 7 give {7, 12} after sorting.
            Dim anInputNumbers() As Integer
            Dim nRow As Integer
            Dim nNumber As Integer
            Dim DrvCurrentRow As DataRowView
            ' ThisBM is a selected row's position in mdvAIEditor, checked against the view's range
            ' before use.
            Dim ThisBM As Integer
            Dim nCount As Integer

100:        If tdbAIEditor.SelectedRows.Count > 0 Then
102:            ReDim anInputNumbers(tdbAIEditor.SelectedRows.Count - 1)
104:            For nRow = 0 To tdbAIEditor.SelectedRows.Count - 1
106:                ThisBM = tdbAIEditor.SelectedRows.Item(nRow)
108:                If ThisBM >= 0 And ThisBM < mdvAIEditor.Count Then
110:                    DrvCurrentRow = mdvAIEditor.Item(ThisBM)
112:                    If mnAIType = OSUtility.enuAIType.eGeneticAlgorithm AndAlso Not mbDataFilters Then
114:                        If DrvCurrentRow.Item("FrequencyDomain") Then
116:                            bFrequencyDomain = True
118:                            bRequired = DrvCurrentRow.Item("Req")
120:                            If tdbAIEditor.SelectedRows.Count > 1 Then
122:                                MsgBox(TL("Only one Frequency Domain may be pruned at a time.  Please edit your gene selection."), MsgBoxStyle.Exclamation, TL("AI"))
124:                                Return Nothing
                                End If
                            End If
                        End If
126:                    nNumber = DrvCurrentRow.Item("Number")
128:                    anInputNumbers(nCount) = nNumber
                    nCount = nCount + 1
                    End If
                Next

                ' If no selected position was in range, nCount is 0 and this leaves an empty array
                ' rather than Nothing.
                ReDim Preserve anInputNumbers(nCount - 1)
130:            Array.Sort(Of Integer)(anInputNumbers)

132:            If bFrequencyDomain And anInputNumbers.Length = 1 Then
                    ' With a single frequency-domain row, DrvCurrentRow still holds that row, so
                    ' its FDParent picks the group. The result is then rebuilt from every
                    ' mdvFrequencyDomain row with that parent, in view order without re-sorting,
                    ' and stays Nothing if none match.
                    Dim nParent As Integer
                    Dim nIndex As Integer
134:                nParent = DrvCurrentRow.Item("FDParent")
136:                anInputNumbers = Nothing
138:                nIndex = 0
140:                For nRow = 0 To mdvFrequencyDomain.Count - 1
142:                    DrvCurrentRow = mdvFrequencyDomain.Item(nRow)
144:                    If CInt(DrvCurrentRow.Item("FDParent")) = nParent Then
146:                        ReDim Preserve anInputNumbers(nIndex)
148:                        anInputNumbers(nIndex) = DrvCurrentRow.Item("Number")
150:                        nIndex = nIndex + 1
                        End If
                    Next
                End If

152:            Return anInputNumbers
            End If

154:        Return Nothing
        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            ' Only exceptions accepted by FilterNativeException are caught; sMsg, passed to it, is
            ' appended to the logged stack, and the function then returns Nothing.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' anList must be sorted ascending for Array.BinarySearch, as GetSelection returns it. For each
    ''' row, the disabled flag of the side shown (long when mbShowLong, otherwise short) is set to
    ''' whether the row's Number is in the list. Passing Nothing therefore clears the flag for every
    ''' row in the view, while the other side's flags are untouched; the grid is then refreshed to
    ''' repaint.
    ''' </summary>
    Public Sub GrayOutInputs(ByVal anList() As Integer)
        Dim sMsg As String = String.Empty
        Try

            Dim n As Integer
            Dim nNumber As Integer
            Dim bOn As Boolean

100:        For n = 0 To mdvAIEditor.Count - 1
102:            nNumber = mdvAIEditor.Item(n).Item("Number")
104:            If anList Is Nothing Then
106:                bOn = False
                ElseIf Array.BinarySearch(anList, nNumber) >= 0 Then
110:                bOn = True
                Else
112:                bOn = False
                End If
114:            If mbShowLong Then
116:                matInputs(nNumber).bDisabledLong = bOn
                Else
118:                matInputs(nNumber).bDisabledShort = bOn
                End If
            Next

120:        tdbAIEditor.Refresh()
        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' anInputList must be ascending. An input whose signal is enuBoth is kept, and its signal is
    ''' set to enuLong when bLong is True, else enuShort. Any other input is removed by shifting
    ''' later entries down one slot and renumbering them, so nNumber keeps matching the array index.
    ''' </summary>
    Public Sub RemoveInputs(ByVal anInputList() As Integer, ByVal bLong As Boolean)
        Dim sMsg As String = String.Empty
        Dim nInput As Integer
        Dim nOptionsEnd As Integer
        Dim i As Integer
        Dim nOldIndex As Integer
        ' nOffset counts removals so far and corrects later list numbers for the shift; removing
        ' {3, 5} deletes index 3, then finds old input 5 at 5 - 1 = 4.
        Dim nOffset As Integer
        Try

100:        If anInputList Is Nothing Then Exit Sub
102:        For nInput = 0 To anInputList.Length - 1
104:            nOldIndex = anInputList(nInput) - nOffset
106:            If matInputs(nOldIndex).nSignal = OSUtility.enuAISignalType.enuBoth Then
108:                matInputs(nOldIndex).nSignal = IIf(bLong, OSUtility.enuAISignalType.enuLong, OSUtility.enuAISignalType.enuShort)
                Else
110:                nOptionsEnd = matInputs.Length - 1
112:                For i = nOldIndex To nOptionsEnd - 1
114:                    matInputs(i) = matInputs(i + 1)
116:                    matInputs(i).nNumber = i
                    Next
118:                ReDim Preserve matInputs(nOptionsEnd - 1)
120:                nOffset = nOffset + 1
                End If
            Next

122:        InitData(mbShowLong)
        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            ' InitData rebuilds the grid from the changed matInputs only when the loop completes;
            ' a caught exception skips that rebuild.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
    End Sub

    Public Property EnableCopyPaste() As Boolean
        Get
            Dim sMsg As String = String.Empty
            Try

200:            Return mbCopyPaste
            Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            mbCopyPaste = bValue
        End Set
    End Property

#End Region 'Methods
End Class
