' Handles several CStrategyManager jobs: counting the periods it holds, reporting the block
' symbols, passing script delete and change notices to the vote, ranking and strategy blocks,
' upgrading settings files that have no version, and checking a strategy before a server upload.
' The VBA script handlers share one order of steps: they skip all work while msProfilePath is
' empty, notify the vote and ranking blocks, save the manager's own settings if that made it
' dirty, then notify every strategy in mcolStrategies and save each dirty one under its collection
' key. Most members catch only exceptions that pass modOTError.FilterNativeException, log them and
' carry on, so a failing call returns its type's default value.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text

Imports EldeLin
Imports OSUtility
Imports OSLanguage
Imports OSVBA
Imports OSDataStoreAPI

Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase
    Implements IStrategyManager

    ''' <summary>
    ''' Pairs a strategy block with its voting signals.
    ''' </summary>
    Private Structure TypeStrategyRun
        Dim moStrategy As CStrategyBlockBase
        Dim moSignals As CVotingSignalsBase
    End Structure

    ''' <summary>
    ''' Cache entry for one strategy file: its summary record plus the file date used to check
    ''' whether the record is still current.
    ''' </summary>
    Private Class CCachedStrategyInfo
        ''' <summary>
        ''' The time information contained in this stamp is not important for our purposes,
        ''' just the name of the file, length and date
        ''' </summary>
        Public StrategyFileDate As Date

        ''' <summary>
        ''' Data block that contains the cached strategy files summary data for display
        ''' </summary>
        Public StrategyRecord As TypeStrategyRecord
    End Class

    ''' <summary>
    ''' Signatures for the manager's notifications: best strategy changed, and a strategy added or
    ''' removed by name.
    ''' </summary>
    Public Delegate Sub BestStrategyChangedEventHandler()
    Public Delegate Sub StrategyAddedEventHandler(ByVal sStrategy As String)
    Public Delegate Sub StrategyRemovedEventHandler(ByVal sStrategy As String)

#Region " Conversions "
    ''' <summary>
    ''' Counts only the periods whose Analyze flag is set. With five periods held and two of them
    ''' flagged, the result is 2.
    ''' </summary>
    Public Function NumAnalyzedPeriods() As Integer Implements IStrategyManager.NumAnalyzedPeriods
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oPeriod As CPeriod
            Dim nNumAnalyzedPeriods As Integer = 0

            For Each oPeriod In mcolPeriods.Values
                If oPeriod.Analyze Then
                    nNumAnalyzedPeriods = nNumAnalyzedPeriods + 1
                End If
            Next

            Return nNumAnalyzedPeriods

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    Public Sub ClearPeriods() Implements IStrategyManager.ClearPeriods
        Dim sNativeInfo As String = String.Empty
        Try
            ' Removes every period. Analysis settings kept on the period objects are not reset
            ' here.
            mcolPeriods.Clear()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    Public Sub AddPeriod(ByVal oPeriod As CPeriod) Implements IStrategyManager.AddPeriod
        Dim sNativeInfo As String = String.Empty
        Try
            ' The period object serves as both key and value, so lookups are by instance.
            mcolPeriods.Add(oPeriod, oPeriod)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    Public ReadOnly Property NumPeriods() As Integer Implements IStrategyManager.NumPeriods
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Counts all held periods, analyzed or not. NumAnalyzedPeriods counts only the
                ' analyzed ones.
                NumPeriods = mcolPeriods.Count

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
#End Region

#Region " Conversions "


    '************************************************************
    'To return all symbols used on the blocks: Max and Price charts
    '************************************************************
    Public Function GetBlockSymbols(ByRef atSymbols() As tSymbol) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            ' Array assignment copies the reference, so the caller gets the manager's own symbol
            ' array. Use the returned count, not the array length, to know how many entries are
            ' valid.
            atSymbols = matSymbols

            Return mnNumSymbols

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
#End Region

#Region " Changes for Release "
#End Region

#Region " VBA Script Changes "
    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Scripts identify this manager by its Name.
                Return Name()
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Default behavior is to allow the programmer to determine which 
    ''' siblings are able to create, delete and modify files.
    ''' </summary>
    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As EldeLin.enumNotifyPriority
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Fixed at medium priority, whatever the script or sibling.
                Return EldeLin.enumNotifyPriority.enuMedium
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property
    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oStrategy As CStrategyBlockBase
            Dim sStrategy As String
            Dim bOldVote As Boolean
            Dim nIndex As Integer

            'check if the settings have never been saved but the process needs to save them.
            If msProfilePath = vbNullString OrElse msProfilePath.Length = 0 Then
                Exit Sub
            End If

            ' Records the dirty state before the vote and ranking blocks react. A save happens
            ' only when this notice turns the manager from clean to dirty, not when it was dirty
            ' already.
            bOldVote = Dirty
            moVote.VBAScriptDeleted(nType, sProgID)
            moRanking.VBAScriptDeleted(nType, sProgID)
            If bOldVote = False And Dirty = True Then
                SaveSettings(msProfilePath, False)
            End If

            ' Each strategy reacts on its own. A strategy that becomes dirty is saved at once
            ' under its collection key, which is its strategy file path.
            For nIndex = 0 To mcolStrategies.Count - 1
                oStrategy = mcolStrategies.GetByIndex(nIndex)
                oStrategy.VBAScriptDeleted(nType, sProgID)
                If oStrategy.Dirty Then
                    sStrategy = CStr(mcolStrategies.GetKey(nIndex))
                    oStrategy.SaveSettings(sStrategy, False)
                End If
            Next

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oStrategy As CStrategyBlockBase
            Dim sStrategy As String
            Dim bOldVote As Boolean
            Dim nIndex As Integer

            'check if the settings have never been saved but the process needs to save them.
            If msProfilePath = vbNullString OrElse msProfilePath.Length = 0 Then
                Exit Sub
            End If

            ' Same clean-to-dirty check as in VBAScriptDeleted, but with whole arrays of changed
            ' script types and ids passed through unchanged.
            bOldVote = Dirty
            moVote.VBAScriptChanged(anType, asProgID)
            moRanking.VBAScriptChanged(anType, asProgID)
            If bOldVote = False And Dirty = True Then
                SaveSettings(msProfilePath, False)
            End If

            ' The arrays go to each strategy in index order. A dirty strategy is saved right after
            ' its own notice, before the next strategy is handled.
            For nIndex = 0 To mcolStrategies.Count - 1
                oStrategy = mcolStrategies.GetByIndex(nIndex)
                oStrategy.VBAScriptChanged(anType, asProgID)
                If oStrategy.Dirty Then
                    sStrategy = CStr(mcolStrategies.GetKey(nIndex))
                    oStrategy.SaveSettings(sStrategy, False)
                End If
            Next

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Closing notice after a batch of VBAScriptChanged calls. It takes the same guard, dirty check
    ''' and per-strategy save steps, so changes that blocks defer until the batch ends are still
    ''' saved.
    ''' </summary>
    Public Overrides Sub VBAScriptChangedFinalCall()
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oStrategy As CStrategyBlockBase
            Dim sStrategy As String
            Dim bOldVote As Boolean
            Dim nIndex As Integer

            'check if the settings have never been saved but the process needs to save them.
            If msProfilePath = vbNullString OrElse msProfilePath.Length = 0 Then
                Exit Sub
            End If

            bOldVote = Dirty
            moVote.VBAScriptChangedFinalCall()
            moRanking.VBAScriptChangedFinalCall()
            If bOldVote = False And Dirty = True Then
                SaveSettings(msProfilePath, False)
            End If

            For nIndex = 0 To mcolStrategies.Count - 1
                oStrategy = mcolStrategies.GetByIndex(nIndex)
                oStrategy.VBAScriptChangedFinalCall()
                If oStrategy.Dirty Then
                    sStrategy = CStr(mcolStrategies.GetKey(nIndex))
                    oStrategy.SaveSettings(sStrategy, False)
                End If
            Next

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region


#Region " Check Version "
    ''' <summary>
    ''' A settings file with no Version/Number entry counts as the oldest layout. It is converted,
    ''' then stamped with the version string so the conversion is not repeated on the next load.
    ''' Files that already carry a version are left alone.
    ''' </summary>
    Private Sub CheckVersion(ByVal oIni As CIni)
        Dim sVersion As String
        Dim bNewVersion As Boolean

        sVersion = oIni.LoadData("Version", "Number", "")
        If sVersion = "" Then
            ConvertSettingsVersionNoneToOT2008PR2E(oIni)
            sVersion = "OT2008 PR2E"
            bNewVersion = True
        End If

        If bNewVersion Then
            oIni.SaveData("Version", "Number", sVersion)
        End If
    End Sub
    ''' <summary>
    ''' Unless General/FilterMethod is 3 (a missing key reads as 0), General/RateSystemsBy is
    ''' overwritten with 5.
    ''' </summary>
    Private Sub ConvertSettingsVersionNoneToOT2008PR2E(ByVal oIni As CIni)
        'filter method ranges changed: apply aggressively
        If oIni.LoadData("General", "FilterMethod", 0) <> 3 Then
            oIni.SaveData("General", "RateSystemsBy", 5)
        End If
    End Sub

#End Region


#Region " REDIRECT TO STRATEGY MAIN "

    ''' <summary>
    ''' Redirect to strategy main so that the dependencies on forms on are strategy main not strategy manager
    ''' Strategy manager is being used in many different places.
    ''' </summary>
    Friend Function CheckServerStrategyRequirements(ByVal sStrategyName As String, ByVal sSymbolsUsedInBlocks As System.Text.StringBuilder, _
                                                    ByRef bOptimized As Boolean, ByRef bMechanicalExits As Boolean, ByRef bUsesOptions As Boolean, _
                                                    ByRef bNoTradePlanBlock As Boolean, ByRef bHasOrdersNotSupported As Boolean, _
                                                    ByRef bUsesTimeframesConfirmation As Boolean, ByRef bUsesPartialExits As Boolean) As Boolean
        Dim sMessage As String
        Dim colGASignals As List(Of CBlockGASignals) = Nothing
        Dim oGASignalsBlock As CBlockGASignals
        Dim oScoringBlock As CBlockScoring
        Dim oConsensusBlock As CBlockConsensus
        Dim sFullStrategyPath As String
        Dim oStrategy As CStrategyMain

        ' The strategy is looked up by its .ots path, the same key the manager stores strategies
        ' under.
        sFullStrategyPath = GetStrategyPath(sStrategyName)
        oStrategy = GetStrategy(sFullStrategyPath)
        'aligning this process with Strategy main
        If CStrategyMain.CheckServerStrategyRequirements(oStrategy.VotingTree, sSymbolsUsedInBlocks, _
                                                            bOptimized, bMechanicalExits, bUsesOptions, _
                                                            bNoTradePlanBlock, bHasOrdersNotSupported, bUsesTimeframesConfirmation, bUsesPartialExits) = False Then

            ' On failure, CStrategyMain's check has set a flag for each broken rule. Each set flag
            ' adds one line to the message, in this fixed order.
            If (bOptimized) Then
                sMessage += "- be a mechanical strategy, so no optimization of any kind." & vbNewLine
            End If
            If (bNoTradePlanBlock) Then
                sMessage += "- contain a trade plan block instead of an orders block." & vbNewLine
            End If
            If (bUsesOptions) Then
                sMessage += "- not be using an options trade plan." & vbNewLine
            End If
            If (bHasOrdersNotSupported) Then
                sMessage += "- only use these order types: market & market-on-open." & vbNewLine
            End If
            If (bUsesPartialExits) Then
                sMessage += "- not be using partial exits." & vbNewLine
            End If
            If (bUsesTimeframesConfirmation) Then
                sMessage += "- not contain any timeframe confirmation (Current+1, Current-1, etc)." & vbNewLine
            End If
            ' Only when the internal authorization flag is set and ServerRouting.ini has
            ' StrategyRunner/DisableStrategyRequirements on can the user accept a failing strategy
            ' with Yes. In every other case the same failure blocks the upload.
            If goSecurity.AuthorizedDalrizaInternal AndAlso CIni.LoadStringBooleanFromIni(modAppUtils.UserAppPath & "\ServerRouting.ini", "StrategyRunner", "DisableStrategyRequirements", False) Then
                If MessageBox.Show(TL("The strategy %1 doesn’t meet the following conditions - it must:", sStrategyName) & vbNewLine & _
                                  sMessage & vbNewLine & _
                                  TL("Are you sure you want to continue?"), _
                                  TL("Strategy Doesn't Meet Conditions"), _
                                  MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then
                    Return False
                End If
            Else
                MessageBox.Show(TL("The strategy %1 doesn’t meet the following requirements necessary to be uploaded to the server. It must:", sStrategyName) & vbNewLine & vbNewLine & _
                                sMessage, _
                                TL("Strategy Doesn't Meet the Requirements"), _
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Return False
            End If
        End If

        ' GA blocks are checked only after the general rules pass. The first GA block that fails
        ' stops the check. A dynamic block fails if it is set to stop manually; a non-dynamic
        ' block fails if its Trainable flags include the full-train flag.
        If (CStrategyMain.GetGASignalsBlocks(oStrategy.VotingTree, colGASignals) > 0) Then
            For Each oGASignalsBlock In colGASignals
                If (oGASignalsBlock.GADynamic AndAlso oGASignalsBlock.GAStopManually) Then
                    MessageBox.Show(TL("The strategy %1 has a GA block and may not be uploaded if the convergence setting is set to ""Stop Manually.""", sStrategyName), _
                        TL("GA Strategy Doesn't Meet the Requirements"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                ElseIf Not oGASignalsBlock.GADynamic AndAlso oGASignalsBlock.Trainable.HasFlag(enuAITrain.enuAITrainFull) Then
                    MessageBox.Show(TL("The strategy %1 has a GA block and may not be uploaded unless it has been trained first.", sStrategyName), _
                        TL("Strategy Doesn't Meet the Requirements"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Next
        End If

        ' A scoring block passes only when its Trainable value is exactly None. A strategy without
        ' one skips this check.
        oScoringBlock = CStrategyMain.GetScoringBlock(oStrategy.VotingTree)
        If (Not oScoringBlock Is Nothing) Then
            If (oScoringBlock.Trainable <> enuAITrain.enuAITrainNone) Then
                MessageBox.Show(TL("Strategy %1 has a NN Score block may not be uploaded unless it has been trained first.", sStrategyName), _
                    TL("Strategy Doesn't Meet the Requirements"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If

        ' The consensus block follows the same rule as the scoring block. Reaching the end means
        ' every check passed.
        oConsensusBlock = CStrategyMain.GetConsensusBlock(oStrategy.VotingTree)
        If (Not oConsensusBlock Is Nothing) Then
            If (oConsensusBlock.Trainable <> enuAITrain.enuAITrainNone) Then
                MessageBox.Show(TL("Strategy %1 as a Consensus block may not be uploaded unless it has been trained first.", sStrategyName), _
                    TL("Strategy Doesn't Meet the Requirements"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If

        Return True

    End Function
#End Region

#Region " SEND TO OMNIVEST "

    Friend Sub UploadProfileToOmniVest(ByVal sApplication As String, ByVal sMethodName As String, ByVal listStrategies As List(Of String), ByVal oParentForm As Form, ByVal sSymbolsUsedInBlocks As System.Text.StringBuilder)
    End Sub

#End Region

    Friend Shared Sub DeleteScriptsOfThisBlock(ByVal sStrategy As String, ByVal sNameRoot As String, ByVal colExceptFiles As HashSet(Of String))
        Dim asFiles() As String
        Dim asName() As String
        Dim nIndex As Integer
        Dim sLastName As String

        ' Lists every script file of the strategy's wizard project.
        asFiles = CIDE.GetScriptFilesForProject(enuVBACompileProject.enuCompileWizard, sStrategy)
        For nIndex = 0 To asFiles.Length - 1
            ' Keeps only the part after the last backslash, so the match runs on the bare file
            ' name.
            asName = Split(asFiles(nIndex), "\")
            sLastName = asName(asName.Length - 1)
            ' InStr returning 1 means a prefix match. Both sides are trimmed and compared
            ' case-insensitively. With sNameRoot "Trend", the file "…\TrendVote.bas" matches but
            ' "…\MyTrend.bas" does not.
            If InStr(sLastName.Trim, sNameRoot.Trim, CompareMethod.Text) = 1 Then
                ' found a script that begins with the same name as the block, delete it if it is not in the exception list
                If colExceptFiles Is Nothing OrElse Not colExceptFiles.Contains(asFiles(nIndex)) Then
                    CIDE.DeleteScriptWithFullPath(asFiles(nIndex))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Asks for a new strategy name and checks it. Each Exit Function leaves the Boolean result at
    ''' False, so True comes only after every check passes. sStrategyOut may already hold a cleaned
    ''' name when the result is False.
    ''' </summary>
    Public Shared Function GetNewPath(ByVal sStrategyIn As String, ByVal sReserved As String, _
            ByRef sPath As String, ByRef sStrategyOut As String) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim sStrategy As String

            ' An empty or cancelled input trims to "", which is treated as the user backing out
            ' without a message.
            sStrategy = Trim(InputBox(TL("Enter the name for the strategy."), "Save As", sStrategyIn))
            If Len(sStrategy) = 0 Then
                Exit Function
            End If

            ' The limit of 34 is checked on the trimmed name before any character checks.
            If Len(sStrategy) > 34 Then
                MsgBox(TL("'%1' is too long! maximum strategy name length is %2", sStrategy, 34), MsgBoxStyle.Exclamation, TL("Name too long"))
                Return False
            End If

            ' Rejects the name if cleaning it as a file name changes it at all, so the name must
            ' already be a valid file name.
            sStrategyOut = modAppUtils.FileNameFixup(sStrategy)
            If sStrategyOut <> sStrategy Then
                MsgBox(TL("'%1' is an invalid filename! Filenames cannot include the characters \/:?*""<>|", sStrategy), MsgBoxStyle.Exclamation, TL("Invalid filename"))
                Exit Function
            End If

            ' Also rejects any character the table-name cleaner would change, because the strategy
            ' name must be safe as a database table name too.
            sStrategyOut = OSUtility.modDBUtils.SafeTableName(sStrategy)
            If sStrategyOut <> sStrategy Then
                MsgBox(TL("'%1' is an invalid name! Strategies cannot include the characters '""[]|`.!;", sStrategy), MsgBoxStyle.Exclamation, TL("Invalid filename"))
                Exit Function
            End If

            ' New strategies always go to UserAppPath\Strategies\<name>.ots. For example, "Swing
            ' A" becomes …\Strategies\Swing A.ots, and an existing file there stops the save.
            sPath = OSUtility.UserAppPath & "\Strategies\" & sStrategyOut & ".ots"
            If OSUtility.FileExists(sPath) Then
                MsgBox(TL("The strategy '%1' already exists!", sStrategyOut), MsgBoxStyle.Exclamation, TL("Duplicate strategy name"))
                Exit Function
            End If

            ' The reserved name is matched case-insensitively, so any casing of it is refused.
            If StrComp(sStrategyOut, sReserved, CompareMethod.Text) = 0 Then
                MsgBox(TL("The name '%1' is reserved and cannot be used as a strategy name!", sReserved), MsgBoxStyle.Exclamation, TL("Invalid strategy name"))
                Exit Function
            End If

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The file of the strategy named sStrategyName: UserAppPath\Strategies\<name>.ots, the key
    ''' the manager keeps its loaded strategies under.
    ''' </summary>
    Private Function GetStrategyPath(ByVal sStrategyName As String) As String
        ' No checks or cleaning: the name is joined into the path exactly as given.
        Return UserAppPath & "\Strategies\" & sStrategyName & ".ots"
    End Function

End Class
