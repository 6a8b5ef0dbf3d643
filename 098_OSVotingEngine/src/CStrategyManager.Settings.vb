' Answers capability, persistence, editing, parameter and plotting requests for a strategy manager
' that holds child strategies in mcolStrategies and owns a ranking block (moRanking) and a vote
' block (moVote). Capability members fold the children's answers into one value, either by "any"
' or by "all". Loading and saving go through CIni: the ranking and vote blocks persist themselves,
' and the manager keeps two General flags. The edit dialog copies values into the blocks and back
' out, and it deletes existing orders when anything changed. Path- or UniqueID-keyed requests are
' routed to the matching child, and every member wraps its body in the same filtered, logging
' catch.
#Region "Imports"
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError
Imports EldeLin.modMain
Imports EldeLin.enuLogTypes
Imports EldeLin.enuSystemStrategyType
Imports EldeLin.enuAITrain
Imports EldeLin.enuAIStrategyType
Imports OSUtility.modUtility
Imports OSUtility.modUtilityMain
Imports OSDataStoreAPI
Imports OSAIPredict
Imports EldeLin

#End Region

Imports WelmeLor.modConstants

Partial Public Class CStrategyManager
    Inherits CStrategyBlockBase

    ''' <summary>
    ''' The manager itself never reports filters, and its children are not consulted. If the catch
    ''' runs, the getter ends without a Return and so yields the Boolean default, False.
    ''' </summary>
    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            ' The When clause runs FilterNativeException before the stack unwinds, which is when
            ' Marshal.GetExceptionPointers still describes the active exception. The text held in
            ' sNativeErrorInfo is appended to the logged stack trace. Every member below repeats
            ' this pattern.
            Dim sNativeErrorInfo As String = String.Empty
            Try

                Return False

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
            End Try


        End Get
    End Property

    ''' <summary>
    ''' Folds the children's training modes by priority: Full beats ResumeTraining, which beats
    ''' None. Example: children reporting None, ResumeTraining, None give ResumeTraining. Children
    ''' reporting None, ResumeTraining, Full return Full as soon as the third is read. With no
    ''' children the result is None.
    ''' </summary>
    Public Overrides ReadOnly Property Trainable() As EldeLin.enuAITrain
        Get
            Dim sNativeErrorInfo As String = String.Empty
            Try
                Dim oStrategy As CStrategyMain
                Dim colStrat As IEnumerator
                Dim nTrainMode As EldeLin.enuAITrain
                Dim nTemp As EldeLin.enuAITrain

                nTemp = enuAITrain.enuAITrainNone

                Try
                    ' The enumerator is driven by hand so that the Finally can dispose it even
                    ' when the early Return leaves the loop.
                    colStrat = mcolStrategies.Values.GetEnumerator()
                    Do While colStrat.MoveNext() = True
                        oStrategy = colStrat.Current
                        nTrainMode = oStrategy.Trainable
                        If nTrainMode = enuAITrain.enuAITrainFull Then
                            Return enuAITrain.enuAITrainFull
                        ElseIf nTrainMode = enuAITrain.enuAITrainResumeTraining Then
                            nTemp = enuAITrain.enuAITrainResumeTraining
                        End If
                    Loop
                Finally
                    ' If GetEnumerator itself threw, colStrat is still Nothing and the TypeOf test
                    ' is False, so Dispose is not attempted on a null reference.
                    If TypeOf colStrat Is IDisposable Then Call CType(colStrat, IDisposable).Dispose()
                End Try

                Return nTemp

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
            End Try

            ' Reached only after the catch has logged an exception.
            Return enuAITrain.enuAITrainNone

        End Get
    End Property
    ''' <summary>
    ''' Returns True only when every child reports NoOptimization; the first child that reports
    ''' False returns False at once. An empty collection yields True, and a logged exception yields
    ''' the default False.
    ''' </summary>
    Public Overrides Function NoOptimization() As Boolean

        Dim sNativeErrorInfo As String = String.Empty
        Try

            For Each oStrategy As CStrategyMain In mcolStrategies.Values
                If oStrategy.NoOptimization() = False Then
                    Return False
                End If
            Next

            Return True

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns Full as soon as any child reports Full. No other child value changes nTemp, so a
    ''' child reporting ResumeTraining still leaves the answer at None. After a logged exception the
    ''' getter has no Return and gives the enum's default value.
    ''' </summary>
    Public Overrides ReadOnly Property GloballyOptimizable() As EldeLin.enuAITrain
        Get
            Dim sNativeErrorInfo As String = String.Empty
            Try
                Dim oStrategy As CStrategyMain
                Dim colStrat As IEnumerator

                Dim nTemp As EldeLin.enuAITrain = EldeLin.enuAITrain.enuAITrainNone

                Try
                    colStrat = mcolStrategies.Values.GetEnumerator()
                    Do While colStrat.MoveNext() = True
                        oStrategy = colStrat.Current
                        If oStrategy.GloballyOptimizable = EldeLin.enuAITrain.enuAITrainFull Then
                            Return enuAITrain.enuAITrainFull
                        End If
                    Loop
                Finally
                    If TypeOf colStrat Is IDisposable Then Call CType(colStrat, IDisposable).Dispose()
                End Try

                Return nTemp

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Or does not short-circuit, so both blocks' Dirty getters are always evaluated. The manager's
    ''' two General flags are not part of this test; EditSettingsEx tracks their changes separately.
    ''' </summary>
    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            Dim sNativeErrorInfo As String = String.Empty
            Try

                Return (moVote.Dirty Or moRanking.Dirty)

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
            End Try


        End Get
    End Property

    ''' <summary>
    ''' Takes the newest of the manager's own mdSettingsDate and every child's SettingsDate. If one
    ''' child was reconfigured after the manager, callers see that child's later date.
    ''' </summary>
    Public Overrides ReadOnly Property SettingsDate() As Date Implements IStrategyManager.SettingsDate
        Get
            Dim sNativeErrorInfo As String = String.Empty
            Try
                Dim oStrategy As CStrategyMain
                Dim dTemp As Date

                dTemp = mdSettingsDate
                For Each oStrategy In mcolStrategies.Values
                    If oStrategy.SettingsDate > dTemp Then dTemp = oStrategy.SettingsDate
                Next

                Return dTemp

            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
            End Try


        End Get
    End Property

    ''' <summary>
    ''' Returns True only if all children report mechanical exits; the first False stops the loop.
    ''' With no children the answer stays True.
    ''' </summary>
    Public Overrides Function MechanicalExits() As Boolean

        Dim sNativeErrorInfo As String = String.Empty
        Try

            Dim bRet As Boolean = True

            For Each oStrategy As CStrategyMain In mcolStrategies.Values
                If oStrategy.MechanicalExits() = False Then
                    bRet = False
                    Exit For
                End If
            Next

            Return bRet

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' A single child using options is enough for the manager to report True; with no children the
    ''' answer is False.
    ''' </summary>
    Public Overrides Function UsesOptions() As Boolean

        Dim sNativeErrorInfo As String = String.Empty
        Try
            For Each oStrategy As CStrategyMain In mcolStrategies.Values
                If oStrategy.UsesOptions() = True Then
                    Return True
                End If
            Next
            Return False

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Passes Nothing for both connections, which makes the full overload open, and later close,
    ''' its own database.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)

        Dim sNativeErrorInfo As String = String.Empty
        Try
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Sub
    ''' <summary>
    ''' Order matters here. The results manager is rebuilt first. The INI is then opened over either
    ''' the supplied database or a freshly opened one. The version check runs before any value is
    ''' read. The ranking and vote blocks load next, with the same connections, and the manager's
    ''' own flags follow.
    ''' </summary>
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, oDB As dao.Database, oADOConn As System.Data.OleDb.OleDbConnection)

        Dim sNativeErrorInfo As String = String.Empty
        Try
            Dim oIni As OSUtility.CIni
            Dim bCloseDB As Boolean

            'Delete any existing results manager - we may be changing symbols
            If (Not moResultsMgr Is Nothing) Then
                moResultsMgr.Dispose()
                moResultsMgr = Nothing
            End If
            ' A new results manager is built for sResultsPath and this manager's UniqueID against
            ' the global results database, replacing any earlier one.
            moResultsMgr = New CResultsMgr(sResultsPath, msUniqueID, goDBResults)

            'Delete any existing results manager - we may be changing symbols
            If (Not moResultsMgrDSS Is Nothing) Then
                ' The DSS results manager is only released here; this method does not create a
                ' replacement.
                moResultsMgrDSS.Dispose()
                moResultsMgrDSS = Nothing
            End If

            ' If either connection is missing, a private database is opened and bCloseDB marks it
            ' for closing before return. When both connections are supplied, the caller keeps
            ' ownership of them.
            If oDB Is Nothing Or oADOConn Is Nothing Then
                oDB = goDBEngine.OpenDatabase(msProfilePath)
                oIni = New CIni(sProfilePath, msUniqueID, "", oDB)
                bCloseDB = True
            Else
                oIni = New CIni(msProfilePath, msUniqueID, "", oDB)
            End If

            'Check the version number as it may be necessary to remove 
            'obsolete settings from the settings file
            CheckVersion(oIni)

            'Load the settings date (the global sub call invokes the analyze on
            'all of the strategies if necessary)
            mdSettingsDate = oIni.LoadData("General", "ConfigDate", #1/1/1970#)
            ' A stored value equal to the load default means no date was ever saved. The current
            ' time is then written back, so later loads return that same stable date.
            If mdSettingsDate = #1/1/1970# Then
                mdSettingsDate = Now
                oIni.SaveData("General", "ConfigDate", mdSettingsDate)
            End If

            ' The blocks receive oDB and oADOConn, so they must load before the private database
            ' is closed further down.
            moRanking.LoadSettings(msProfilePath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
            moVote.LoadSettings(msProfilePath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)

            ' Both flags default to True when their keys are absent, and SaveSettings writes them
            ' back under the same keys.
            mbExitOnReversingSignals = oIni.LoadData("General", "UseReversing", True)
            mbUseReinforcingSignals = oIni.LoadData("General", "UseReinforcing", True)

            ' mbAIStrategy is recomputed from scratch. It becomes True if IsAIStrategy accepts any
            ' child's UniqueID, and it stays False when mcolStrategies is Nothing or empty.
            mbAIStrategy = False
            If Not (mcolStrategies Is Nothing) Then
                For Each oStrategy As CStrategyMain In mcolStrategies.Values
                    If IsAIStrategy(oStrategy.UniqueID) Then
                        mbAIStrategy = True
                        Exit For
                    End If
                Next
            End If
            ' The INI object is disposed before the database it was built on is closed.
            If Not oIni Is Nothing Then
                oIni.Dispose()
                oIni = Nothing
            End If
            If bCloseDB Then
                oDB.Close()
                oDB = Nothing
            End If
            ' Resets the global ProcessMajor text to empty once loading has finished.
            goProcess.ProcessMajor = ""

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' The ranking and vote blocks save to msProfilePath first. The two manager flags are then
    ''' written to the General section under the keys LoadSettings reads, so a save followed by a
    ''' load returns the same values.
    ''' </summary>
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)

        Dim sNativeErrorInfo As String = String.Empty
        Try
            moRanking.SaveSettings(msProfilePath, bReSave)
            moVote.SaveSettings(msProfilePath, bReSave)

            Dim oIni As OSUtility.CIni
            oIni = New CIni(msProfilePath, msUniqueID)
            oIni.SaveData("General", "UseReversing", mbExitOnReversingSignals)
            oIni.SaveData("General", "UseReinforcing", mbUseReinforcingSignals)
            oIni.Dispose()
            goProcess.ProcessMajor = ""
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Forwards to EditSettingsEx with Nothing for both the parameter delegate and the block
    ''' delegate.
    ''' </summary>
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeErrorInfo As String = String.Empty
        Try
            Return EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' With a strategy path, the request goes to that child and the child's result is returned as
    ''' is. Without a path, the manager's own dialog is shown. In that case the result is True only
    ''' when the user pressed OK and something actually changed.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean

        Dim sNativeErrorInfo As String = String.Empty
        Try
            Dim oForm As frmStrategyManager
            Dim bSettingsChanged As Boolean
            Dim bExit As Boolean
            Dim bReinforce As Boolean

            If Len(sStrategyPath) > 0 Then
                ' An unknown path becomes an exception, which the catch logs; the function then
                ' returns its default, False.
                If mcolStrategies.Contains(sStrategyPath) = False Then Throw New Exception("EditSettings called with invalid strategy: " & sStrategyPath)
                EditSettingsEx = CType(mcolStrategies(sStrategyPath), CStrategyMain).EditSettingsEx(sProfileName, sStrategyPath, delAddParam, delAddBlock)

            Else
                oForm = New frmStrategyManager
                bSettingsChanged = False

                'Load the UI
                moRanking.InitUI(oForm.ctlBlockSystemRanking1, True, delAddParam)
                moVote.InitUI(oForm.ctlBlockVoting1, True, True, False, Nothing)
                oForm.SetValues(mbExitOnReversingSignals, mbUseReinforcingSignals)

                ' ShowDialog blocks until the form closes. Any result other than OK leaves the
                ' stored settings untouched, because nothing is read back from the controls.
                Dim bRet As Boolean = (oForm.ShowDialog() = Windows.Forms.DialogResult.OK)
                If bRet Then
                    'Get values from the UI
                    moRanking.GetValuesFromUI(oForm.ctlBlockSystemRanking1)
                    moVote.GetValuesFromUI(oForm.ctlBlockVoting1)

                    ' Each flag counts as changed only when it differs from the stored value.
                    ' Example: stored exit True and reinforce False, dialog returns True and True.
                    ' Only reinforce is updated, and bSettingsChanged becomes True.
                    oForm.GetValues(bExit, bReinforce)
                    If bExit <> mbExitOnReversingSignals Then
                        mbExitOnReversingSignals = bExit
                        bSettingsChanged = True
                    End If
                    If bReinforce <> mbUseReinforcingSignals Then
                        mbUseReinforcingSignals = bReinforce
                        bSettingsChanged = True
                    End If

                    ' Edits made in the ranking or vote controls surface through Dirty. That works
                    ' because GetValuesFromUI has already copied them into the blocks.
                    bSettingsChanged = bSettingsChanged OrElse Dirty

                    If bSettingsChanged Then
                        ' Orders already generated under the old settings are wiped whenever
                        ' anything changed, before the new settings are saved.
                        DeleteAllOrdersInternal(sProfileName)
                    End If

                    ' Saving happens on every OK, whether or not anything changed.
                    SaveSettings("", False)

                End If

                ' The form is disposed on both the OK and the cancel paths. And on two Booleans
                ' gives the same answer as AndAlso here.
                oForm.Dispose()
                Return (bRet And bSettingsChanged)

            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Deletes the profile's orders from the main results database with an empty second argument.
    ''' When the profile also processes DSS, it deletes them from the DSS database scoped to this
    ''' manager's UniqueID. Each COrders is disposed in a Finally, so a failed delete still releases
    ''' it. This method has no catch of its own; exceptions reach the caller's catch.
    ''' </summary>
    Private Sub DeleteAllOrdersInternal(ByVal sProfileName As String)

        Dim oOrders As MiviVio.COrders
        'We are going to delete all orders.  The strategies do not seem dirty
        'but their "TopRank" and "Vote" signals are dirty.
        oOrders = New MiviVio.COrders(goDBResults)
        Try
            oOrders.DeleteAllOrders(sProfileName, "")
        Finally
            oOrders.Dispose()
        End Try

        If goProfile.ProcessDSS Then
            oOrders = New MiviVio.COrders(goDBResultsDSS)
            Try
                oOrders.DeleteAllOrders(sProfileName, msUniqueID)
            Finally
                oOrders.Dispose()
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The path must be a key of mcolStrategies, and the child does the actual deleting. An unknown
    ''' path is thrown and then logged.
    ''' </summary>
    Public Overrides Sub DeleteSettings(ByVal sPath As String)

        Dim sNativeErrorInfo As String = String.Empty
        Try
            'There are no settings to delete at this level
            If (mcolStrategies.Contains(sPath) = False) Then Throw New Exception("DeleteSettings called with invalid strategy: " & sPath)
            CType(mcolStrategies(sPath), CStrategyMain).DeleteSettings(sPath)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each child goes through the steps in a fixed order: receive the caller's frames, have its
    ''' stored frames loaded, have those applied, then be saved. The locals bIsAIStrategy,
    ''' anTFPeriodicity and anTFCompression are shared across iterations. They are handed to
    ''' LoadStrategyTimeFrames before EnableStrategyTimeframes reads them, and nNumTimeFrames takes
    ''' LoadStrategyTimeFrames' return value.
    ''' </summary>
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As EldeLin.enuPeriodicity, ByRef anCompression() As Short)

        Dim sNativeErrorInfo As String = String.Empty
        Try
            Dim oStrategy As CStrategyMain
            Dim nNumTimeFrames As Integer
            Dim bIsAIStrategy As Boolean
            Dim anTFPeriodicity() As enuPeriodicity
            Dim anTFCompression() As Short


            For Each oStrategy In mcolStrategies.Values

                'Send time frame data to the strategy
                oStrategy.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)

                'Load strategy time frame data from the INI file
                nNumTimeFrames = LoadStrategyTimeFrames( _
                    oStrategy.UniqueID, bIsAIStrategy, anTFPeriodicity, anTFCompression)

                'If this is not an AI strategy, reset the time frame data
                EnableStrategyTimeframes(oStrategy, bIsAIStrategy, nNumTimeFrames, anTFPeriodicity, anTFCompression)

                'Save the time frame data
                SaveStrategyTimeFrames(oStrategy)

            Next

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' colList is cleared and then gets one entry per child. The key is the child's UniqueID and
    ''' the value is a new SortedList that the child fills. This nested shape is what SetParameters
    ''' and PruneAI look up. SortedList.Add throws on a duplicate key, so two children sharing a
    ''' UniqueID would stop the listing at the second one.
    ''' </summary>
    Public Overrides Sub GetParameterList(ByVal colList As System.Collections.SortedList)

        Dim sNativeErrorInfo As String = String.Empty
        Try
            Dim oStrategy As CStrategyMain
            Dim colStrat As IEnumerator
            Dim colTemp As SortedList

            colList.Clear()
            Try
                colStrat = mcolStrategies.Values.GetEnumerator()
                Do While colStrat.MoveNext() = True
                    oStrategy = colStrat.Current
                    colTemp = New SortedList
                    oStrategy.GetParameterList(colTemp)
                    colList.Add(oStrategy.UniqueID, colTemp)
                Loop
            Finally
                If TypeOf colStrat Is IDisposable Then Call CType(colStrat, IDisposable).Dispose()
            End Try


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try


    End Sub

    ''' <summary>
    ''' Expects the nested shape produced by GetParameterList. A child whose UniqueID is not a key
    ''' is left untouched, and keys without a matching child are ignored. Example: keys A and C with
    ''' children A and B updates only A.
    ''' </summary>
    Public Overrides Sub SetParameters(ByVal colList As System.Collections.SortedList, ByVal bResetTraining As Boolean)

        Dim sNativeErrorInfo As String = String.Empty
        Try
            Dim oStrategy As CStrategyMain
            Dim colStrat As IEnumerator
            Dim colTemp As SortedList

            Try
                colStrat = mcolStrategies.Values.GetEnumerator()
                Do While colStrat.MoveNext() = True
                    oStrategy = colStrat.Current
                    If colList.Contains(oStrategy.UniqueID) Then
                        colTemp = colList(oStrategy.UniqueID)
                        oStrategy.SetParameters(colTemp, bResetTraining)
                    End If
                Loop
            Finally
                If TypeOf colStrat Is IDisposable Then Call CType(colStrat, IDisposable).Dispose()
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try


    End Sub
    ''' <summary>
    ''' Routes each child's sublist the same way SetParameters does, so children missing from
    ''' colList are not pruned.
    ''' </summary>
    Public Overrides Sub PruneAI(ByVal colList As System.Collections.SortedList)

        Dim sNativeErrorInfo As String = String.Empty
        Try
            Dim oStrategy As CStrategyMain
            Dim colStrat As IEnumerator
            Dim colTemp As SortedList

            Try
                colStrat = mcolStrategies.Values.GetEnumerator()
                Do While colStrat.MoveNext() = True
                    oStrategy = colStrat.Current
                    If colList.Contains(oStrategy.UniqueID) Then
                        colTemp = colList(oStrategy.UniqueID)
                        oStrategy.PruneAI(colTemp)
                    End If
                Loop
            Finally
                If TypeOf colStrat Is IDisposable Then Call CType(colStrat, IDisposable).Dispose()
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try


    End Sub

    ''' <summary>
    ''' Every child whose UniqueID equals sBaseStrategy receives the call, and the loop does not
    ''' stop at the first match. The index passed on is always 0, whatever nIndex holds. If no child
    ''' matches, nothing happens.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)

        Dim sNativeErrorInfo As String = String.Empty
        Try
            'Essentially, just call SetBlocks for the sub strategy since, by definition, only 
            'sub strategies can use this method
            Dim oStrategy As CStrategyMain
            Dim colStrat As IEnumerator

            Try
                colStrat = mcolStrategies.Values.GetEnumerator()
                Do While colStrat.MoveNext() = True
                    oStrategy = colStrat.Current
                    If oStrategy.UniqueID = sBaseStrategy Then
                        oStrategy.SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, 0, bSaveSettings)
                    End If
                Loop
            Finally
                If TypeOf colStrat Is IDisposable Then Call CType(colStrat, IDisposable).Dispose()
            End Try

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try


    End Sub

    ''' <summary>
    ''' Only trade-plan plots are handled here; any other plot type returns without drawing. Before
    ''' either branch, tSettings is overwritten with the All-periodicity analyze settings, and
    ''' because it is ByRef the caller sees them afterwards.
    ''' </summary>
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As EldeLin.CNSDPBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As EldeLin.INSSymbol, ByVal oResult As EldeLin.CVotingResultBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oDisplaySettings As EldeLin.INSDisplaySettings, ByRef tSettings As EldeLin.TypeAnalyzeSettings)

        Dim sNativeErrorInfo As String = String.Empty
        Try
            If oPlot.PlotType = EldeLin.enuPlotType.enuPlotTypeTradePlans Then
                'Set the analyze settings for "All"
                goWorld.GetAnalyzeSettings(Nothing, enuPeriodicity.enuPeriodAll, 0, tSettings)
                'No unique id means the strategy manager needs to plot
                If Len(sUniqueID) = 0 Then
                    PlotOrders(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, _
                        oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
                Else
                    Dim oStrategy As CStrategyBlockBase
                    ' An unknown UniqueID ends the call without plotting. The child is called with
                    ' an empty UniqueID, the same value that makes this method plot its own
                    ' orders.
                    oStrategy = GetStrategyByUniqueId(sUniqueID)
                    If oStrategy Is Nothing Then Exit Sub

                    oStrategy.Plot("", sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
                End If
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try


    End Sub

End Class
