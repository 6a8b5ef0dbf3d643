' Combines a voting block and an advisor-filtering block into one strategy block, and forwards
' loading, saving, deleting, timeframes, parameters, plotting and analysis to both children. After
' construction, deserialization, loading, saving and a confirmed edit, the vote child's VoteMethod
' and Tolerance are copied onto the advisor filter, so the filter works with the vote's current
' settings. Analysis runs the vote first and then the filter over the same result, signals and
' score arrays. Most public members wrap their body in a Try; when FilterNativeException accepts
' an exception, it is logged with native info and not rethrown, so a function returns its type's
' default value (False, Nothing, 0).
Option Strict On
Option Explicit On
Imports System.Math
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Imports OSConsensusMatrixSolver

''' <summary>
''' Custom serialization writes only the two child blocks. Other state, such as msUniqueID, is not
''' stored by this class's GetObjectData.
''' </summary>
<Serializable()> _
Public Class CBlockClassicOTVoting
    Inherits CStrategyBlockBase
    Implements System.Runtime.Serialization.ISerializable

    ' Aggregate two blocks: vote and advisor filtering

    Private moVote As CStrategyBlockBase                ' vote
    ''' <summary>
    ''' Always holds a CBlockAdvisorFiltering, for the same reason as moVote. AdvisorCutOff and the
    ''' probe read its filter-specific members through a cast.
    ''' </summary>
    Private moAdvisorFilter As CStrategyBlockBase       ' advisor filter (with cutoff)

    ''' <summary>
    ''' A new block owns a new vote and a new advisor filter, synchronised as on loading.
    ''' </summary>
    Public Sub New()
        ' Both children must exist before the synchronization below, because it reads from the
        ' vote and writes into the filter.
        moVote = New CBlockVoting()
        moAdvisorFilter = New CBlockAdvisorFiltering()

        SynchronizeVoteProperties()
    End Sub

    ''' <summary>
    ''' Deserialize.
    ''' </summary>
    Protected Sub New(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext)
        ' The keys and types here must match those written in GetObjectData. A renamed key would
        ' make GetValue fail when an existing stream is loaded.
        moVote = CType(oData.GetValue("moVote", GetType(CBlockVoting)), CBlockVoting)
        moAdvisorFilter = CType(oData.GetValue("moAdvisorFilter", GetType(CBlockAdvisorFiltering)), CBlockAdvisorFiltering)

        'In the past the tolerance was set after the OK button, but created some inconsistencies.
        'We now sync the fields at loading and when editing the settings.
        SynchronizeVoteProperties()
        Return
    End Sub

    '''<summary>
    ''' Serialize.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        ' The declared types given here are the ones the deserializing constructor asks for when
        ' it reads the values back.
        oData.AddValue("moVote", moVote, GetType(CBlockVoting))
        oData.AddValue("moAdvisorFilter", moAdvisorFilter, GetType(CBlockAdvisorFiltering))
        Return
    End Sub

    ' Inherited
    Public Overrides Function Name() As String
        Dim sNativeInfo As String = String.Empty
        Try
            ' The name is fixed and does not depend on either child.
            Name = "Vote"
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Reading returns only this block's own field. Writing copies the same ID into both children,
    ''' so the composite and its two children share one ID.
    ''' </summary>
    Public Overrides Property UniqueID() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                UniqueID = msUniqueID
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As String)
            msUniqueID = value
            moVote.UniqueID = value
            moAdvisorFilter.UniqueID = value
        End Set
    End Property

    ''' <summary>
    ''' Takes the vote child's description when there is one. The translated "Classic OT" text is
    ''' used only when moVote is Nothing.
    ''' </summary>
    Public Overrides Function Description() As String
        Dim sNativeInfo As String = String.Empty
        Try
            If moVote IsNot Nothing Then
                Description = moVote.Description
                Exit Function
            End If
            Description = TL("Classic OT")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function LongDescription() As String
        Dim sNativeInfo As String = String.Empty
        Try
            LongDescription = TL("Vote arrays of signals and generates a voteline. Then filter the signals using the advisor ratings and specific cutoff values.")
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' Not used
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Symbol = ""
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' Not used
    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Timeframe = 0
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' Can accept multiple connections (signals)
    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' AcceptsMultipleConnections, HasTracks, HasVote and HasFilters all report the
                ' vote child's answer. The advisor filter's own values are never consulted.
                AcceptsMultipleConnections = moVote.AcceptsMultipleConnections
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' Has tracks
    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasTracks = moVote.HasTracks
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' Has votes
    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                HasVote = moVote.HasVote
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' Has filters
    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' HasFilters also comes from the vote child, not from the advisor filter.
                HasFilters = moVote.HasFilters
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' The block configuration data is dirty
    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The non-short-circuit Or reads both children. The block counts as dirty if
                ' either child has unsaved changes.
                Dirty = moVote.Dirty Or moAdvisorFilter.Dirty
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' The date of the block (usually the settings date)
    Public Overrides ReadOnly Property SettingsDate() As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Reports the later of the two children's settings dates by comparing their OLE
                ' Automation values. For example, 10.5 and 12.25 give 12.25, converted back to a
                ' Date, so the time of day is kept.
                SettingsDate = Date.FromOADate(Max(moVote.SettingsDate.ToOADate, moAdvisorFilter.SettingsDate.ToOADate))
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' Load the settings for the block
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' This overload passes Nothing for both the DAO database and the OLE DB connection and
            ' lets the children handle that case.
            LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    Public Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        Dim sNativeInfo As String = String.Empty
        Try
            ' The vote is loaded before the filter. The synchronization afterwards overwrites
            ' whatever VoteMethod and Tolerance the filter loaded with the vote's values.
            moVote.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
            moAdvisorFilter.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
            SynchronizeVoteProperties()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' Save the settings of all blocks
    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Both children write to the same path. Synchronizing afterwards keeps the filter's
            ' in-memory method and tolerance equal to the vote's.
            moVote.SaveSettings(sPath, bReSave)
            moAdvisorFilter.SaveSettings(sPath, bReSave)
            SynchronizeVoteProperties()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' One-way copy from vote to filter of the vote method and tolerance; nothing flows back. It
    ''' has no Try, so a failed cast or setter propagates to the caller. Only the caller's exception
    ''' filter decides whether it is logged, and the constructors do not catch it at all.
    ''' </summary>
    Private Sub SynchronizeVoteProperties()
        Dim vote As CBlockVoting = CType(moVote, CBlockVoting)
        Dim advisorFilter As CBlockAdvisorFiltering = CType(moAdvisorFilter, CBlockAdvisorFiltering)

        advisorFilter.VoteMethod = vote.VoteMethod
        advisorFilter.Tolerance = vote.Tolerance
    End Sub

    ' Delete the settings file
    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Both children delete their settings from the same file path. The vote child goes
            ' first.
            moVote.DeleteSettings(sPath)
            moAdvisorFilter.DeleteSettings(sPath)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' Edit the settings
    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' The delAddBlock argument is ignored and both delegates are passed as Nothing. The
            ' dialog therefore opens as a normal OK/Cancel editor, and the wizard guard in
            ' EditSettingsEx is skipped.
            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Edit the settings of this block.
    ''' </summary>
    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' The data blocks are called from the Optimize Wizard
            Dim oForm As frmBlockClassicOTVoting
            Dim vote As CBlockVoting = CType(moVote, CBlockVoting)
            Dim advisorFilter As CBlockAdvisorFiltering = CType(moAdvisorFilter, CBlockAdvisorFiltering)
            Dim bDirty As Boolean

            ' When a parameter delegate is supplied and the security check fails, a message is
            ' shown and False is returned before any form is created.
            If Not goSecurity.AuthorizedStrategyWizard3() AndAlso delAddParam IsNot Nothing Then
                MsgBox(TL("This block does not have any parameters which can be added to a Strategy Wizard experiment."), MsgBoxStyle.Information, TL("Strategy Wizard"))
                Return False
            End If

            oForm = New frmBlockClassicOTVoting
            ' Passes the block's read-only flag on to the dialog before the child controls are
            ' initialised.
            oForm.BlockReadOnly = BlockReadOnly

            ' Stores the delegate in the inherited field before the children's UIs are
            ' initialised. In the delegate branch the children receive
            ' MyBase.AddStrategyFinderParameters as their callback.
            mdelAddParam = delAddParam

            ' With a parameter delegate, the dialog becomes a Close-only window and each child UI
            ' is wired to the base parameter callback. Without one, both children get Nothing. The
            ' three Boolean flags given to the vote's InitUI are interpreted by CBlockVoting.
            If delAddParam IsNot Nothing Then
                ' The block edit code is being called from the Analytics tab
                ' Change the OK button to a Close button
                oForm.cmdOK.Text = TL("&Close")
                oForm.cmdCancel.Visible = False

                vote.InitUI(oForm.ctlBlockVoting1, False, True, False, AddressOf MyBase.AddStrategyFinderParameters)
                advisorFilter.InitUI(oForm.ctlAdvisorFiltering1, AddressOf MyBase.AddStrategyFinderParameters)
            Else
                vote.InitUI(oForm.ctlBlockVoting1, False, True, False, Nothing)
                advisorFilter.InitUI(oForm.ctlAdvisorFiltering1, Nothing)
            End If

            ' bDirty is set to true only if user presses OK and something is changed
            bDirty = (oForm.ShowDialog = System.Windows.Forms.DialogResult.OK)
            If bDirty Then
                ' Values are pulled from both controls before the synchronization. A method or
                ' tolerance entered in the vote control therefore replaces anything set for the
                ' filter.
                vote.GetValuesFromUI(oForm.ctlBlockVoting1)
                advisorFilter.GetValuesFromUI(oForm.ctlAdvisorFiltering1)
                SynchronizeVoteProperties()
            End If
            oForm.Dispose()

            ' True only when the dialog closed with OK. After Cancel, neither child has read its
            ' control.
            EditSettingsEx = bDirty
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' Set the timeframes used for the calculations
    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim sNativeInfo As String = String.Empty
        Try
            ' The arrays are passed ByRef to each child in turn. If the vote replaces or changes
            ' them, the filter receives the changed arrays.
            moVote.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
            moAdvisorFilter.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' Fill a list with parameters from this block and its children
    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Both children add their parameters to the same SortedList, the vote first, so the
            ' caller sees one combined list.
            moVote.GetParameterList(colList)
            moAdvisorFilter.GetParameterList(colList)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' Set the parameters in their blocks for this block and its children
    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            ' The same combined list goes to both children, and each applies its own entries from
            ' it.
            moVote.SetParameters(colList, bResetTraining)
            moAdvisorFilter.SetParameters(colList, bResetTraining)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' Set block pointers
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sNativeInfo As String = String.Empty
        Try
            ' The children are told not to save (False), so saving happens at most once, here, for
            ' the whole composite. The filter is set up before the vote.
            moAdvisorFilter.SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, nIndex, False)
            moVote.SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, nIndex, False)

            If bSaveSettings = True Then
                'When doing strategy wizard we will normally provide the sBaseStrategy and sStrategyPath together
                'Here we save the sub blocks by specifying the unmodified profiles settings paramter.
                'Hence the logic below is needed to retrieve the desired path.
                Dim sPath As String = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
                DeleteSettings(sPath)
                SaveSettings(sPath, True)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' Inherited: Plot
    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, _
                              ByVal oDP As CNSDPBase, _
                              ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, _
                              ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
                              ByVal oSymbol As INSSymbol, _
                              ByVal oResult As CVotingResultBase, _
                              ByVal oSignals As CVotingSignalsBase, _
                              ByVal oPlot As CSystemPlotExBase, _
                              ByVal oDisplaySettings As INSDisplaySettings, _
                              ByRef tSettings As TypeAnalyzeSettings)

        Dim sNativeInfo As String = String.Empty
        Try
            ' The vote draws first and the filter draws second onto the same plot object with the
            ' same range and settings.
            moVote.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
            moAdvisorFilter.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, nPeriodicity As enuPeriodicity, nCompression As Short, lRec As Integer, ByVal sStrategyPath As String)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Left button (1) with no shift (0) runs the assistant. Left button with shift 1 opens
            ' the probe. Every other combination returns without doing anything.
            If nButton = 1 And nShift = 0 Then
                ' Call the assistant
                DoAssistant()
                Exit Sub
            End If

            If nButton = 1 And nShift = 1 Then
                ' Call the vote probe
                DoVoteProbe(oSignals, oResult, oDP, lRec, tSettings)
                Exit Sub
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Just pass this to vote
            moVote.ClickTrack(nButton, nShift, sUniqueID, oDP, oResult, oSignals, nPeriodicity, nCompression, tSettings, sName, nType)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' Analyze
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim sNativeInfo As String = String.Empty
        Try
            'This block works differently than others in that vote has the signals
            'The voteling and thus all other signals are not calculated until the
            'advisor/filter block analysis procedure

            'Vote: Calculate votes and set signals for each vote type specified
            '     Does not calculate advisor or filter signals, and thus voteline
            moVote.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)

            'Advisor/Filter: Calculate voteline score, advisor rating and create voteline sigs for each vote type specified
            moAdvisorFilter.Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, anScoreLong, anScoreShort)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ' Optimization is determined by the advisor filter
    Public Overrides Function NoOptimization() As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' The composite can be optimized exactly when the advisor filter says it can. The vote
            ' child's answer is not asked.
            NoOptimization = moAdvisorFilter.NoOptimization
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' Do the assistant
    Private Sub DoAssistant()
    End Sub

    ' Do the vote probe
    Private Sub DoVoteProbe(ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal tSettings As TypeAnalyzeSettings)
        ' Both probe controls start as Nothing and are passed to the probe form's constructor
        ' before either child sets them up.
        Dim oFormVoteProbe As ctlBlockVotingProbe = Nothing
        Dim oFormAdvisorProbe As ctlBlockAdvisorFilteringProbe = Nothing
        Dim nActionSignal As enuSigSign


        ' Only records 0 through NumRec - 1 can be probed. For example, with NumRec 100, records 0
        ' through 99 open the probe, while 100 or -1 return silently. This method has no Try, so
        ' errors surface in ClickVote's handler.
        If nRec > oDP.NumRec - 1 Or nRec < 0 Then
            ' outside of the array
            Exit Sub
        End If

        ' Show the probe form
        Dim oForm As New frmBlockClassicOTVotingProbe(oFormVoteProbe, oFormAdvisorProbe)

        ' Setup the probe form
        DirectCast(moVote, CBlockVoting).SetupVoteProbe(oFormVoteProbe, oSignals, oDP, nRec, nActionSignal)
        ' Only the filter's probe setup receives the result object and the analysis settings. The
        ' form is shown modally and disposed once the user closes it.
        DirectCast(moAdvisorFilter, CBlockAdvisorFiltering).SetupVoteProbe(oFormAdvisorProbe, oSignals, oResult, oDP, nRec, tSettings)
        oForm.ShowDialog()
        oForm.Dispose()
    End Sub

    ''' <summary>
    ''' Exposes the advisor filter's cut-off to other code in the same assembly by casting the child
    ''' to its concrete type.
    ''' </summary>
    Friend Function AdvisorCutOff() As Single
        Return DirectCast(moAdvisorFilter, CBlockAdvisorFiltering).AdvisorCutOff()
    End Function

End Class
