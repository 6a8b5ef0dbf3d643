' A strategy block, NSP-41, that optionally drops part of the voting engine's output and keeps its
' one setting, AllowShorts, in the strategy INI file under the block's unique ID. LoadSettings
' reads that setting, works out the strategy's unique ID and decides from the presence of a
' support file whether the block is disabled. Only when it is enabled does it load the inner
' strategy from that file. Analyze and EditSettingsEx both depend on that disabled flag and on the
' NSP-41 authorization check. Every method logs exceptions only when the native-exception filter
' accepts them; any exception the filter rejects still propagates to the caller.
Imports EldeLin

<Serializable()> Public Class CBlockNSP41
    Inherits OSVotingEngine.CBlockNSPBase
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Written by SaveSettings and GetObjectData and set by the editing dialog; it defaults to True
    ''' when the INI file has no value.
    ''' </summary>
    Dim mbAllowShorts As Boolean
    ''' <summary>
    ''' Not serialized; LoadSettings sets it again from whether the support file exists.
    ''' </summary>
    Private mbDisabled As Boolean

    Public Sub New()
        Dim sFolderPath As String

        sFolderPath = String.Empty

    End Sub

    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> Public Overloads Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)

        Const sPROC As String = "GetObjectData"
        Dim sMsg As String

        sMsg = String.Empty

        Try

            MyBase.GetObjectData(oData, oContext)

            ' Only mbAllowShorts is added on top of the base data; the disabled flag is left out
            ' because LoadSettings recomputes it.
            oData.AddValue("mbAllowShorts", mbAllowShorts)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

    Overrides Function Name() As String

        Const sPROC As String = "Name"
        Dim sMsg As String

        Name = Nothing
        sMsg = String.Empty

        Try

            ' Returns a fixed string; Description below returns the same text.
            Name = "NSP-41"

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Function

    Overrides Function Description() As String

        Const sPROC As String = "Description"
        Dim sMsg As String

        Description = Nothing
        sMsg = String.Empty

        Try

            Description = "NSP-41"

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Function

    Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, _
       ByVal sStrategyPassWord As String, ByVal oDB As DAO.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        'Loads serialized block data.  Plug in your data members and other intialization tasks here.

        Const sPROC As String = "LoadSettings"
        Dim sMsg As String
        Dim oIni As OSUtility.CIni
        Dim sFilePath As String

        sMsg = String.Empty

        Try

            ' The unique ID is the INI section, so SaveSettings must use the same msUniqueID for
            ' the value to round-trip.
            oIni = New OSUtility.CIni(sStrategyPath, msUniqueID)

            mbAllowShorts = oIni.LoadData("AllowShorts", "Value", True)

            oIni.Dispose()

            ' The path is built from string pieces under the application folder, ending in the
            ' file NSP-41.otnsp; its existence decides mbDisabled further down.
            sFilePath = modAppUtils.AppPath & "\Data" & Mid("ABCDEFGHIJKLMNOPQRSTUVWXYZ", 2, 1) & "ase\" & "N" & "SP-" & 41.ToString() & ".otnsp"

            ' Or evaluates both sides, but the Else branch is reached only when both are set, so
            ' oDB.Name is never read on Nothing. Example: strategy path C:\S\Trend.ini with no
            ' database gives "Trend^" followed by msUniqueID.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                moStrategy.UniqueID = IO.Path.GetFileNameWithoutExtension(sStrategyPath) & "^" & msUniqueID
            Else
                moStrategy.UniqueID = IO.Path.GetFileNameWithoutExtension(oDB.Name) & "^" & msUniqueID
            End If

            mbDisabled = Not modAppUtils.FileExists(sFilePath)

            If Not mbDisabled Then
                ' The inner strategy is read from the support file, not from sStrategyPath, and
                ' without database handles.
                moStrategy.LoadSettings(sFilePath, sProfilePath, sResultsPath, "<STRATEGY_PASSWORD>", Nothing, Nothing)
            End If

            ' A fresh load counts as unchanged, so only later edits mark the block dirty.
            mbDirty = False

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

    Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)

        Const sPROC As String = "SaveSettings"

        Dim sMsg As String
        Dim oIni As OSUtility.CIni

        sMsg = String.Empty

        Try

            oIni = New OSUtility.CIni(sPath, msUniqueID)

            ' This writes to the section that LoadSettings reads from.
            oIni.SaveData("AllowShorts", "Value", mbAllowShorts)

            oIni.Dispose()

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

    Friend Overrides Function CompileStrategy() As Boolean

        Dim sCodeToCompile As String

        ' The code string is "_~NSP-41", the block name with a fixed prefix.
        sCodeToCompile = "_~" & "N" & "SP-" & 41.ToString()

        CompileStrategy = CompileNSPBlock(sCodeToCompile)

    End Function

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
       ByVal nStartRec As Integer, _
       ByVal nNumRec As Integer, _
       ByVal bOptimize As Boolean, _
       ByRef tSettings As TypeAnalyzeSettings, _
       ByVal oSymbol As INSSymbol, _
       ByVal oResult As CVotingResultBase, _
       ByRef oSignals As CVotingSignalsBase, _
       ByRef anScoreLong() As Short, _
       ByRef anScoreShort() As Short)

        'Just modify this method to suite your block

        Const sPROC As String = "Analyze"
        Dim sMsg As String
        Dim n As Integer
        Dim nRecCount As Integer
        Dim tVoteLineShort() As Integer
        Dim tVoteLine() As Integer
        Dim anSignalLine() As Integer
        Dim tVoteScore() As Integer

        sMsg = String.Empty

        Try

            ' Without authorization, or with the support file missing, the method does nothing and
            ' leaves all outputs as the caller passed them.
            If goSecurity.AuthorizedNSP41() Then

                If Not mbDisabled = True Then

                    ' The base analysis gets Nothing for both score arrays, so when shorts are
                    ' allowed this method leaves anScoreLong and anScoreShort untouched.
                    Call MyBase.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, Nothing, Nothing)

                    'Override vote results to include shorts (or not)
                    If Not mbAllowShorts Then
                        ' Upper bound is nStartRec + nNumRec - 1, so indices cover every record up
                        ' to the end of the window. Example: nStartRec 100 with nNumRec 50 gives
                        ' indices 0 to 149.
                        ReDim anScoreLong(nNumRec + nStartRec - 1)
                        ReDim anScoreShort(nNumRec + nStartRec - 1)

                        oSignals.VotedSignals(nPeriodicity, nCompression, anSignalLine, tVoteLine, Nothing, anScoreLong, anScoreShort)

                        ' Called with no arrays before the filtered line is rebuilt from the
                        ' signals read just above.
                        oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

                        ' Only entries whose signal value is 1 go through AddSignal, which adds to
                        ' tVoteLineShort and tVoteScore and keeps count in nRecCount. Any other
                        ' value is dropped. Example: signals 1, -1, 1 keep the first and third
                        ' vote-line entries.
                        For n = 0 To anSignalLine.Length - 1
                            If anSignalLine(n) = 1 Then
                                Call AddSignal(tVoteLine(n), True, tVoteLineShort, tVoteScore, nRecCount)
                            End If
                        Next

                        ' When no entry was kept, tVoteScore stays Nothing and the vote line is
                        ' left as it was after the empty SetVoteLine call.
                        If Not tVoteScore Is Nothing Then
                            oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, tVoteScore.Length, tVoteLineShort, tVoteScore, Nothing, anScoreLong, anScoreShort)
                        End If

                    End If

                End If
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Sub

    Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As EldeLin.CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean

        'This method should not be modified as it overrides
        'the Base class EditSettings() method.

        Const sPROC As String = "EditSettings"
        Dim sMsg As String

        sMsg = String.Empty

        Try

            ' Passes Nothing for both delegates, so the Strategy Wizard check in EditSettingsEx is
            ' skipped and the delAddBlock argument received here is not passed on.
            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Function

    Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As EldeLin.CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        'Not meant to be modified, UI for only editing narrowing settings.

        Const sPROC As String = "EditSettingsEx"
        Dim sMsg As String
        Dim oFrm As frmNSPFilter
        Dim bOldAllowShorts As Boolean

        sMsg = String.Empty

        Try

            'Strategy Wizard does not support adding parameters to the filters and
            '  generally should not.
            If Not delAddParam Is Nothing Then
                MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), MsgBoxStyle.Information, TL("Strategy Wizard"))
                Exit Function
            End If

            If mbDisabled Then
                MsgBox(TL("The NSP-41 support file is missing.  Please run the installation."), MsgBoxStyle.Exclamation, "Not installed")
                Exit Function
            End If

            If goSecurity.AuthorizedNSP41() = False Then
                MsgBox(TL("You are not authorized to use NSP-41."), MsgBoxStyle.Exclamation, "Not Authorized")
                Exit Function
            End If

            ' The old value is kept so that the dirty flag is only raised by a real change.
            bOldAllowShorts = mbAllowShorts
            oFrm = New frmNSPFilter
            ' The dialog takes the block's read-only state.
            oFrm.BlockReadOnly = Me.BlockReadOnly

            oFrm.Initialize(mbAllowShorts, True)
            ' On Cancel, mbAllowShorts keeps its previous value.
            If oFrm.ShowDialog() = DialogResult.OK Then

                oFrm.GetValues(mbAllowShorts)
                ' The Or keeps an earlier dirty state even if this edit changed nothing.
                mbDirty = mbDirty Or (bOldAllowShorts <> mbAllowShorts)
            End If
            oFrm.Dispose()

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try

    End Function

End Class
