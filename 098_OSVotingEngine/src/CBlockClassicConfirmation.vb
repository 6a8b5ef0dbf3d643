' Combines a systems-testing block and a confirmation block into one strategy block that reports
' itself as "Confirm". Most members forward to both inner blocks in turn, and flags such as
' HasTracks or Dirty are the Or of both. Analyze runs the systems block first, possibly on another
' symbol or timeframe, and turns its tracks back into the caller's series. It then runs the
' confirmation block on the original data and signals. The confirmation block's higher-timeframes
' method is copied from the systems block on load and after editing. SetTimeFrames must run before
' Analyze, because the timeframe shifts look up mcolTimeframes.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports OSUtility.OSLanguage
Imports EldeLin
Imports System.Collections.Generic
Imports OSUtility
Imports OSUtility.ExternalApps
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices


''' <summary>
''' Most members are wrapped in a Catch that is filtered by modOTError.FilterNativeException. When
''' the filter accepts, the error is logged with the text held in sKB appended, and the member
''' returns its type's default value (Nothing, False or 0). When the filter declines, the exception
''' propagates to the caller.
''' </summary>
<Serializable()> Public Class CBlockClassicConfirmation
    Inherits CStrategyBlockBase
    Implements ISerializable


#Region "Serialization"
    ''' <summary>
    ''' A new block owns a new systems-testing block and a new confirmation block.
    ''' </summary>
    Public Sub New()
        ' Both inner blocks are created here, so the forwarding members can call them without a
        ' Nothing check. Description still checks moSystems.
        moSystems = New CBlockSystemTesting
        moConfirmation = New CBlockConfirmation
    End Sub

    'Constructor to deserialize
    Protected Sub New(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        ' Restores the two inner blocks under the same keys that GetObjectData writes.
        ' mbHigherTimeframesEnteringBlock is not in the stream, so it reads False after
        ' deserialization.
        moSystems = oData.GetValue("moSystems", GetType(CBlockSystemTesting))
        moConfirmation = oData.GetValue("moConfirmation", GetType(CBlockConfirmation))
    End Sub

    'Serialization function.
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Protected Sub GetObjectData(ByVal oData As SerializationInfo, ByVal oContext As StreamingContext)
        ' These key strings must match the ones the deserializing constructor reads. Renaming
        ' either side stops previously serialized blocks from loading.
        oData.AddValue("moSystems", moSystems, GetType(CBlockSystemTesting))
        oData.AddValue("moConfirmation", moConfirmation, GetType(CBlockConfirmation))
    End Sub

    ''' <summary>
    ''' Explicit ISerializable implementation that forwards to the protected GetObjectData above.
    ''' </summary>
    Private Sub ISerializable_GetObjectData(ByVal oData As System.Runtime.Serialization.SerializationInfo, ByVal oContext As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        Call GetObjectData(oData, oContext)
    End Sub
#End Region


    'Declare module variables
    Private moSystems As CBlockSystemTesting
    ''' <summary>
    ''' Runs the signal confirmation step. Its HigherTimeframesMethod is the value that the
    ''' HigherTimeframesMethod property and Analyze read.
    ''' </summary>
    Private moConfirmation As CBlockConfirmation
    ''' <summary>
    ''' Only stored here and handed to moSystems.InitUI when the settings dialog opens. Analyze does
    ''' not read it.
    ''' </summary>
    Private mbHigherTimeframesEnteringBlock As Boolean

    ''' <summary>
    ''' Gives other code in the assembly direct access to the inner systems block, the same instance
    ''' this block forwards to.
    ''' </summary>
    Friend Function SystemsBlock() As CBlockSystemTesting
        Return moSystems
    End Function

    ''' <summary>
    ''' Taken from the systems block alone. The confirmation block has no say in global
    ''' optimisation.
    ''' </summary>
    Public Overrides ReadOnly Property GloballyOptimizable() As enuAITrain
        Get
            Dim sKB As String = String.Empty
            Try
                Return moSystems.GloballyOptimizable
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
    End Property

    Public Overrides Function Name() As String
        Dim sKB As String = String.Empty
        Try
            ' This fixed name is also what VBAScriptNotifyName reports.
            Name = "Confirm"
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Function

    Public Overrides Property UniqueID() As String
        Get
            Dim sKB As String = String.Empty
            Try
                Return msUniqueID
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
        Set(ByVal sNewVal As String)
            msUniqueID = sNewVal
            ' The same ID is pushed into both inner blocks, so their results and stored settings
            ' are keyed alike. The getter only returns the outer copy.
            moSystems.UniqueID() = sNewVal
            moConfirmation.UniqueID() = sNewVal
        End Set
    End Property

    Public Overrides Function Description() As String
        Dim sKB As String = String.Empty
        Try
            If Not moSystems Is Nothing Then
                ' Falls back to fixed text only when moSystems is Nothing. Analyze parses the
                ' first word of the systems description, so the format of this text affects
                ' analysis.
                Description = moSystems.Description
            Else
                Description = TL("Confirms signals")
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Function

    Public Overrides Function LongDescription() As String
        Dim sKB As String = String.Empty
        Try
            LongDescription = TL("Performs signal's confirmaton between different signals lines, that can be the same periodicity or different periodicities")
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Function

    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sKB As String = String.Empty
            Try
                ' The outer block reports no symbol of its own. The systems block's symbol is
                ' exposed through SymbolEx, and Analyze uses it to pick a confirm symbol.
                Symbol = ""
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
    End Property

    Friend ReadOnly Property SymbolEx() As String
        Get
            SymbolEx = moSystems.Symbol
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sKB As String = String.Empty
            Try
                ' Always 0 at this level. The systems block's timeframe offset, read through
                ' TimeframeEx and in Analyze, is what decides the timeframe shift.
                Timeframe = 0
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
    End Property

    Friend ReadOnly Property TimeframeEx() As Integer
        Get
            TimeframeEx = moSystems.Timeframe
        End Get
    End Property

    Public ReadOnly Property HigherTimeframesMethod() As enuHigherTimeframesMethod
        Get
            Dim sKB As String = String.Empty
            Try
                ' Read from the confirmation block, which LoadSettings and EditSettingsEx keep in
                ' step with the systems block. Analyze may switch it to enuAlign when the systems
                ' timeframe is zero or negative.
                HigherTimeframesMethod = moConfirmation.HigherTimeframesMethod
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
    End Property

    Public Property HigherTimeframesEnteringBlock() As Boolean
        Get
            Dim sKB As String = String.Empty
            Try
                HigherTimeframesEnteringBlock = mbHigherTimeframesEnteringBlock
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
        Set(ByVal bNewVal As Boolean)
            mbHigherTimeframesEnteringBlock = bNewVal
        End Set
    End Property


    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sKB As String = String.Empty
            Try
                ' Multiple connections are accepted exactly when the confirmation block accepts
                ' them.
                AcceptsMultipleConnections = moConfirmation.AcceptsMultipleConnections
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sKB As String = String.Empty
            Try
                ' VB's Or evaluates both sides, so both inner blocks are always queried. The same
                ' holds for HasVote, HasFilters and Dirty below.
                HasTracks = moSystems.HasTracks Or moConfirmation.HasTracks
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sKB As String = String.Empty
            Try
                HasVote = moSystems.HasVote Or moConfirmation.HasVote
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sKB As String = String.Empty
            Try
                HasFilters = moSystems.HasFilters Or moConfirmation.HasFilters
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
    End Property


    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            Dim sKB As String = String.Empty
            Try
                ' Unsaved changes in either inner block make the whole block dirty.
                Dirty = moSystems.Dirty Or moConfirmation.Dirty
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property SettingsDate() As Date
        Get
            Dim sKB As String = String.Empty
            Try
                ' Returns the later of the two settings dates, compared as OLE automation numbers.
                ' For example, values 10.5 and 12.25 give 12.25.
                SettingsDate = Date.FromOADate(Math.Max(moSystems.SettingsDate.ToOADate(), moConfirmation.SettingsDate.ToOADate()))
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
    End Property

    Public Overloads Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String)
        Dim sKB As String = String.Empty
        Try
            ' Passes Nothing for both the DAO database and the OLE DB connection.
            Call LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, Nothing, Nothing)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    Public Overloads Overrides Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection)
        Dim sKB As String = String.Empty
        Try
            'Load systems testing block
            Call moSystems.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
            'Load Confirmation block
            Call moConfirmation.LoadSettings(sStrategyPath, sProfilePath, sResultsPath, sStrategyPassWord, oDB, oADOConn)
            ' Runs after both loads; otherwise the confirmation block's own stored method would
            ' overwrite it. The systems block's method is the one that counts.
            moConfirmation.HigherTimeframesMethod = moSystems.HigherTimeframesMethod
            ' A negative systems timeframe zeroes the confirmation block's after-tolerance, which
            ' Analyze later passes to ConvertTracks.
            If moSystems.Timeframe < 0 Then
                moConfirmation.ToleranceAfter = 0
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    Public Overrides Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean)
        Dim sKB As String = String.Empty
        Try
            ' Both inner blocks write to the same path, systems first. DeleteSettings below clears
            ' them in the same order.
            Call moSystems.SaveSettings(sPath, bReSave)
            Call moConfirmation.SaveSettings(sPath, bReSave)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    Public Overrides Sub DeleteSettings(ByVal sPath As String)
        Dim sKB As String = String.Empty
        Try
            'Delete settings of the blocks
            Call moSystems.DeleteSettings(sPath)
            Call moConfirmation.DeleteSettings(sPath)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    Public Overrides Function EditSettings(ByVal sProfileName As String, ByVal sStrategyPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sKB As String = String.Empty
        Try
            ' delAddBlock is not used. EditSettingsEx is called with no parameter callback and no
            ' block callback.
            EditSettings = EditSettingsEx(sProfileName, sStrategyPath, Nothing, Nothing)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Function

    Public Overrides Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
        Dim sKB As String = String.Empty
        Try
            '   Apply properties
            Dim frmBlockConfirmation As New frmBlockClassicConfirmation
            ' Stored in the base field before the callback is wired up. When it is Nothing,
            ' dUserData stays Nothing and the inner controls get no parameter callback.
            mdelAddParam = delAddParam
            Dim dUserData As DelegateAddStrategyFinderParameter = Nothing
            frmBlockConfirmation.BlockReadOnly = BlockReadOnly
            If Not mdelAddParam Is Nothing Then
                dUserData = AddressOf AddStrategyFinderParameters
            End If
            Dim dtEvaluate As DataTable
            Dim dtTradingVehicles As DataTable
            Dim reportTemplateDS As DataSet
            Dim oIni As CIni
            ' dtEvaluate, dtTradingVehicles, reportTemplateDS and oIni start unset and are handed
            ' to InitUI. The same variables go back to moSystems.GetValuesFromUI after OK, so
            ' their state carries from setup to read-back.
            Call moSystems.InitUI(frmBlockConfirmation.ctlBlockSystemTesting1, sPath, True, mbHigherTimeframesEnteringBlock, dUserData, dtEvaluate, dtTradingVehicles, reportTemplateDS, oIni)

            ' The confirmation control is set up after the systems control, so it receives the
            ' systems block's current timeframe.
            moConfirmation.SignalsTimeframe = moSystems.Timeframe
            Call moConfirmation.InitUI(frmBlockConfirmation.ctlBlockConfirmation1, dUserData)
            'Show the dialog
            Dim bOK As Boolean = (frmBlockConfirmation.ShowDialog() = DialogResult.OK)
            If bOK = True Then
                Call moSystems.GetValuesFromUI(frmBlockConfirmation.ctlBlockSystemTesting1, dtEvaluate, dtTradingVehicles, reportTemplateDS, oIni)
                Call moConfirmation.GetValuesFromUI(frmBlockConfirmation.ctlBlockConfirmation1)
                ' The user may have changed the method or the timeframe in the systems control, so
                ' both are copied again after the values are read back.
                moConfirmation.HigherTimeframesMethod = moSystems.HigherTimeframesMethod
                moConfirmation.SignalsTimeframe = moSystems.Timeframe
            End If
            'Properly Dispose the object
            Call frmBlockConfirmation.Dispose()
            ' On Cancel, GetValuesFromUI is skipped, although SignalsTimeframe was already set
            ' before the dialog. The form is disposed either way, and the result is the OK flag.
            EditSettingsEx = bOK

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Function

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)
        Dim sKB As String = String.Empty
        Try
            Dim oP As CPeriod
            Dim n As Integer

            ' Periods are ordered by a CPeriod comparer and stored as both key and value, so
            ' PrepareAlignedSignals can find the current period's position and step from it. If
            ' the comparer rates two entries equal, Add throws before the inner blocks are
            ' updated. With nNumPCs 0 the list is empty.
            mcolTimeframes = New SortedList(New CPeriod(), nNumPCs)
            For n = 0 To nNumPCs - 1
                oP = New CPeriod(anPeriodicity.GetValue(n), anCompression.GetValue(n))
                mcolTimeframes.Add(oP, oP)
            Next

            ' The inner blocks receive the same arrays only after the outer list is built.
            Call moSystems.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
            Call moConfirmation.SetTimeFrames(nNumPCs, anPeriodicity, anCompression)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    Public Overrides Sub GetParameterList(ByVal colList As SortedList)
        Dim sKB As String = String.Empty
        Try
            ' Both inner blocks add their entries to the one list, systems first.
            Call moSystems.GetParameterList(colList)
            Call moConfirmation.GetParameterList(colList)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    Public Overrides Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)
        Dim sKB As String = String.Empty
        Try
            ' Both inner blocks read the same list, and bResetTraining is passed through
            ' unchanged.
            Call moSystems.SetParameters(colList, bResetTraining)
            Call moConfirmation.SetParameters(colList, bResetTraining)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim sKB As String = String.Empty
        Try
            ' The inner blocks are told not to save, so the outer block can save once for both.
            Call moSystems.SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, nIndex, False)
            Call moConfirmation.SetBlocks(sBaseStrategy, asBaseUniqueID, asStrategy, asUniqueID, nIndex, False)

            If bSaveSettings = True Then
                Dim sPath As String
                ' The file is named after the base strategy inside the user's Strategies folder.
                ' For example, base name X gives ...\Strategies\X.ots.
                sPath = modAppUtils.UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
                ' Settings are deleted before the re-save, so entries written by the previous
                ' configuration do not remain beside the new ones.
                Call DeleteSettings(sPath)
                Call SaveSettings(sPath, True)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim sKB As String = String.Empty
        Try
            Call moSystems.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
            ' Both inner blocks plot into the same oPlot, systems first.
            Call moConfirmation.Plot(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, tSettings)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        Dim sKB As String = String.Empty
        Try
            ' With button 1 and Shift 1, the vote probe opens at record lRec using the backtest
            ' end date from tSettings. Buttons other than 1 and other Shift values are ignored.
            If nButton = 1 And nShift = 0 Then
                Call DoAssistant()
            ElseIf nButton = 1 And nShift = 1 Then
                Call DoVoteProbe(oSignals, tSettings.dBTEndDate, oDP, lRec)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
        Dim sKB As String = String.Empty
        Try
            ' Track clicks go to the systems block only. The confirmation block is not told about
            ' them.
            Call moSystems.ClickTrack(nButton, nShift, sUniqueID, oDP, oResult, oSignals, nPeriodicity, nCompression, tSettings, sName, nType)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    'Analysis Function
    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim sKB As String = String.Empty
        Try
            Dim oADP As CNSDPBase
            Dim oConfirmSymbol As INSSymbol
            Dim oADPResult As CVotingResultBase
            Dim tLocalAnalyzeSettings As TypeAnalyzeSettings
            Dim bRunMainSystem As Boolean
            Dim nLocalOptimizeStartRec As Integer
            Dim nLocalOptimizeNumRec As Integer
            Dim bConfirmSystemReRun As Boolean
            Dim bHigherTimeframesSystemReRun As Boolean
            Dim oHigherTimeframesPeriod As CPeriod

            Dim nIndex As Integer


            ' The locals start as the caller's inputs, and the symbol switch and timeframe shift
            ' below may replace them. The confirmation step at the end always uses the original
            ' oDP, oSymbol, oResult, settings and record range.
            oADP = oDP
            oConfirmSymbol = oSymbol
            oADPResult = oResult
            tLocalAnalyzeSettings = tSettings
            ' The systems block starts out optimising as the caller requested. This is recomputed
            ' when a confirm symbol is used.
            bRunMainSystem = bOptimize
            nLocalOptimizeStartRec = nStartRec
            nLocalOptimizeNumRec = nNumRec

            ' A blank systems symbol means the systems block runs on the caller's symbol.
            ' CompareTo is case-sensitive, so names that differ only in case count as different
            ' symbols.
            If moSystems.Symbol.Trim.Length > 0 Then
                If oSymbol.Symbol.CompareTo(moSystems.Symbol) <> 0 Then
                    Dim oSym As tSymbol
                    oSym.sSymbol = oSymbol.Symbol
                    oSym.sCountry = oSymbol.Country
                    oSym.sExchange = oSymbol.Exchange
                    oSym.nSymbolType = oSymbol.SymbolType
                    ' Resolves the systems block's symbol against the current one. Nothing ends
                    ' the run without touching oSignals.
                    oConfirmSymbol = oSymbol.GetConfirmSymbol(moSystems.Symbol, "", "", -1, oSym, True, "CBlockClassicConfirmation.Analyze")
                    If oConfirmSymbol Is Nothing Then
                        Exit Sub
                    End If

                    tLocalAnalyzeSettings.dLastOptimized = CDate(oConfirmSymbol.GetDate("BTRunDate", True))
                    ' The systems block is re-optimised only when the confirm symbol's stored
                    ' BTRunDate is earlier than the backtest end date. That stored date is written
                    ' further down after an optimised run.
                    bRunMainSystem = tLocalAnalyzeSettings.dLastOptimized < tSettings.dBTEndDate
                    tLocalAnalyzeSettings.bOptimized = False
                    ' Uses the same periodicity and compression as the caller's series, but for
                    ' the confirm symbol.
                    oADP = oDP.GetDPEx(oConfirmSymbol.Symbol, oConfirmSymbol.Country, oConfirmSymbol.Exchange, oConfirmSymbol.SymbolType, nPeriodicity, nCompression)
                    ' With no systems enabled, an empty series does not stop the run here.
                    If oADP Is Nothing OrElse oADP.NumRec = 0 Then
                        If moSystems.HasSystemsEnabled = True OrElse oADP Is Nothing Then
                            Call oConfirmSymbol.Dispose()
                            Call oSignals.ClearTracks(nPeriodicity, nCompression)
                            Call oSignals.SetVoteLine(nPeriodicity, nCompression, 0, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                            Exit Sub
                        End If
                    End If

                    ' The confirm symbol's series is analysed in full, not just the caller's
                    ' record range.
                    nLocalOptimizeStartRec = 0
                    nLocalOptimizeNumRec = oADP.NumRec

                    ' The result object is looked up by the systems block's ID for the confirm
                    ' symbol. If none exists, the run ends and the tracks are left as they were.
                    oADPResult = oResult.GetResult(moSystems.UniqueID, oADP.Symbol, oADP.Country, oADP.Exchange, oADP.SymbolType)
                    If oADPResult Is Nothing Then
                        Call oConfirmSymbol.Dispose()
                        Exit Sub
                    End If

                    ' Marks oConfirmSymbol and oADPResult as owned here. Every later exit, and the
                    ' tail of the method, disposes them while this flag is set.
                    bConfirmSystemReRun = True
                End If
            End If

            ' Starts as the caller's own period. AdjustTimeFrame may replace it with the shifted
            ' one.
            oHigherTimeframesPeriod = New CPeriod(nPeriodicity, nCompression)

            ' With a positive timeframe and enuUseCurrentBar, the systems block is run once per
            ' voted signal on aligned data, instead of once on a shifted series.
            If moSystems.Timeframe > 0 AndAlso HigherTimeframesMethod = enuHigherTimeframesMethod.enuUseCurrentBar Then
                If Not PrepareAlignedSignals(moSystems.Timeframe, oADP, nPeriodicity, nCompression, oSignals, bOptimize, tLocalAnalyzeSettings, oConfirmSymbol, oADPResult) Then
                    If bConfirmSystemReRun = True Then
                        Call oConfirmSymbol.Dispose()
                        Call oADPResult.Dispose()
                    End If
                    Call oSignals.ClearTracks(nPeriodicity, nCompression)
                    Exit Sub
                End If
                ' Only bOptimized from the local settings is passed back to the caller at this
                ' point.
                tSettings.bOptimized = tLocalAnalyzeSettings.bOptimized
            End If

            ' Covers every other case: enuUseCurrentBar with a zero or negative timeframe, or any
            ' other method. For example, Timeframe -1 with enuUseCurrentBar enters here, runs on
            ' the shifted series, and then has its method set to enuAlign.
            If HigherTimeframesMethod <> enuHigherTimeframesMethod.enuUseCurrentBar OrElse moSystems.Timeframe <= 0 Then
                If moSystems.Timeframe <> 0 Then
                    ' AdjustTimeFrame receives oADP as both input and output, and fills
                    ' oHigherTimeframesPeriod from the offset into mcolTimeframes. Failure ends
                    ' the run with tracks cleared.
                    If Not CStrategyBlockUtils.AdjustTimeFrame(oADP, mcolTimeframes, moSystems.Timeframe, oHigherTimeframesPeriod, oADP) Then
                        If bConfirmSystemReRun = True Then
                            Call oConfirmSymbol.Dispose()
                            Call oADPResult.Dispose()
                        End If
                        Call oSignals.ClearTracks(nPeriodicity, nCompression)
                        Exit Sub
                    End If
                    ' After the shift, a missing series, or an empty one while systems are
                    ' enabled, ends the run with a zero vote line.
                    If oADP Is Nothing OrElse (oADP.NumRec = 0 AndAlso moSystems.HasSystemsEnabled) Then
                        If bConfirmSystemReRun = True Then
                            Call oConfirmSymbol.Dispose()
                            Call oADPResult.Dispose()
                        End If
                        Call oSignals.ClearTracks(nPeriodicity, nCompression)
                        Call oSignals.SetVoteLine(nPeriodicity, nCompression, 0, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                        Exit Sub
                    End If
                    nLocalOptimizeStartRec = 0
                    nLocalOptimizeNumRec = oADP.NumRec
                    ' Flags that the tracks now belong to another timeframe and must be converted
                    ' back.
                    bHigherTimeframesSystemReRun = True
                End If

                ' Runs the systems block on whichever series was chosen above: the caller's, the
                ' confirm symbol's, or the shifted one.
                Call moSystems.Analyze(oADP, nPeriodicity, nCompression, nLocalOptimizeStartRec, nLocalOptimizeNumRec, bRunMainSystem, tLocalAnalyzeSettings, oConfirmSymbol, oADPResult, oSignals, Nothing, Nothing)
                If moSystems.Timeframe <= 0 Then
                    ' This changes the confirmation block's method for later calls too, because
                    ' the HigherTimeframesMethod property reads it. The ConvertTracks call and the
                    ' final check below therefore see enuAlign.
                    moConfirmation.HigherTimeframesMethod = enuHigherTimeframesMethod.enuAlign
                End If
            End If

            ' Tracks produced on another symbol or timeframe are mapped onto the caller's series
            ' oDP before the confirmation block reads them. The third flag is True for
            ' enuUseCurrentBar or enuUsePreviousBarNative, and the fourth marks a negative
            ' timeframe. The tolerances come from the confirmation block.
            If bConfirmSystemReRun = True Or bHigherTimeframesSystemReRun = True Then
                tSettings.bOptimized = tLocalAnalyzeSettings.bOptimized
                'Convert higher timeframes to lower timeframes
                Call oSignals.ConvertTracks(nPeriodicity, nCompression, oADP, oDP, HigherTimeframesMethod = enuHigherTimeframesMethod.enuUseCurrentBar OrElse HigherTimeframesMethod = enuHigherTimeframesMethod.enuUsePreviousBarNative, moSystems.Timeframe < 0, moConfirmation.ToleranceBefore, moConfirmation.ToleranceAfter)
            End If
            ' Only an optimised run updates BTRunDate and BTEnd, inside BeginUpdate and EndUpdate;
            ' the next call's re-optimise test reads BTRunDate. Disposal happens either way.
            If bConfirmSystemReRun = True Then
                If tLocalAnalyzeSettings.bOptimized = True Then
                    'Save The optimization properties
                    Call oConfirmSymbol.BeginUpdate()
                    Call oConfirmSymbol.SetDate("BTRunDate", True, Now)
                    Call oConfirmSymbol.SetDate("BTEnd", True, tLocalAnalyzeSettings.dBTEndDate)
                    Call oConfirmSymbol.EndUpdate()
                End If
                'Dispose objects
                Call oConfirmSymbol.Dispose()
                Call oADPResult.Dispose()
            End If

            ' Reads the first word of the systems description as an integer. TryParse leaves 0
            ' when it fails, so "Trend cross" behaves like "0 systems": child signal set 0 is
            ' copied into oSignals and the method ends without the confirmation step. "2 systems"
            ' carries on. A description without a space skips this check, and any exception here
            ' is swallowed before the run continues.
            nIndex = moSystems.Description.IndexOf(" ")
            If nIndex >= 0 Then
                Dim nPotentialIndicatorIndex As Integer
                Try
                    Integer.TryParse(moSystems.Description.Substring(0, nIndex), nPotentialIndicatorIndex)
                    If nPotentialIndicatorIndex = 0 Then
                        Call oSignals.ChildSignals(0).CopyTo(oSignals, False, True, False)
                        Exit Sub
                    End If
                Catch ex As Exception

                End Try

            End If


            'Analyze block
            Call moConfirmation.Analyze(oDP, nPeriodicity, nCompression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals, Nothing, Nothing)

            ' The confirmation block has just run on the caller's original series and range. The
            ' tracks are cleared only for enuUseCurrentBar with a non-zero timeframe. A zero or
            ' negative timeframe forces enuAlign above, so only the positive-timeframe path
            ' reaches this clear.
            If HigherTimeframesMethod = enuHigherTimeframesMethod.enuUseCurrentBar AndAlso moSystems.Timeframe <> 0 Then
                Call oSignals.ClearTracks(nPeriodicity, nCompression)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds aligned signal sets for each voted signal of the current period, using the period
    ''' nTimeframe steps away in mcolTimeframes. Returns False, so Analyze clears tracks and exits,
    ''' when the list is unset, the target index is out of range, the target period is not time
    ''' based or is calculated, or no signals were voted. Otherwise it returns True, even if no
    ''' entry produced a set.
    ''' </summary>
    Private Function PrepareAlignedSignals(ByVal nTimeframe As Integer, ByVal oDP As CDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Int16, ByVal oSignals As CVotingSignalsBase, ByVal bOptimize As Boolean, ByVal tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase) As Boolean
        Dim oP As New CPeriod(nPeriodicity, nCompression)

        If mcolTimeframes Is Nothing Then
            Return False
        End If

        Dim nIndex As Integer
        ' Example: with three periods and the current one at index 0, nTimeframe 1 selects index
        ' 1, while nTimeframe 3 gives 3, which is out of range.
        nIndex = mcolTimeframes.IndexOfKey(oP) + nTimeframe
        If nIndex < 0 Or nIndex >= mcolTimeframes.Count Then
            Return False
        End If

        Dim oAlignPeriod As CPeriod
        oAlignPeriod = mcolTimeframes.GetByIndex(nIndex)
        If oAlignPeriod.TimeBased = False Then
            Return False
        End If
        If oAlignPeriod.Calculated Then
            Return False
        End If

        Dim nSignalsFound As Integer
        Dim anDP As Integer()
        Dim anTrack As Integer()

        ' Fills anDP and anTrack for the current period. The returned count bounds the loop below.
        nSignalsFound = oSignals.VotedSignals(nPeriodicity, nCompression, anDP, anTrack, Nothing, Nothing, Nothing)
        If nSignalsFound = 0 Then
            Return False
        End If

        Dim n As Integer
        ' Existing aligned sets are removed first, so each call starts from an empty store.
        CType(oSignals, CVotingSignals).ClearAlignedSignals()
        For n = 0 To nSignalsFound - 1
            ' The sign comes from anDP(n) and the date from record anTrack(n). Entries whose sign
            ' is zero create nothing.
            If SigSign(anDP(n)) <> 0 Then
                CreateAlignedSignals(oDP, oSignals, oDP.Date(anTrack(n)), oAlignPeriod, bOptimize, tSettings, oSymbol, oResult)
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Builds one aligned signal set from data for oAlignPeriod that ends at dAlignToDate. It runs
    ''' the systems block over that data, converts the tracks back onto oDP's period, and stores the
    ''' result in oSignals under the period and track offset.
    ''' </summary>
    Private Sub CreateAlignedSignals(ByVal oDP As CDP, ByVal oSignals As CVotingSignalsBase, ByVal dAlignToDate As Date, ByVal oAlignPeriod As CPeriod, ByVal bOptimize As Boolean, ByVal tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase)
        Dim oADP As CDP
        Dim oConfirmSignals As CVotingSignalsBase
        Dim nOffset As Integer
        Dim sID As String
        Dim nTrackOffset As Integer

        ' Returns the record offset and fills nTrackOffset and sID, which key and name the aligned
        ' set.
        nOffset = CStrategyBlockUtils.CalcAlignedDateOffset(oDP, dAlignToDate, oAlignPeriod, True, nTrackOffset, sID)

        ' Several signals may fall on the same aligned bar. The first one to create a set for a
        ' track offset is kept, and later ones are skipped.
        If CType(oSignals, CVotingSignals).ContainsAlignedSignals(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nTrackOffset) Then
            Exit Sub
        End If

        ' If the aligned series cannot be built, this signal is skipped and no entry is added.
        If Not CStrategyMain.CreateAlignedDP(oDP, nOffset, oAlignPeriod, False, True, oADP) Then
            Exit Sub
        End If

        ' The ID is the offset plus one (offset 4 gives 5). The systems run below receives it in
        ' tSettings.
        tSettings.nDynamicConfirmId = nOffset + 1

        'Create Signals Container
        oConfirmSignals = New CVotingSignals(msUniqueID, False, True, False, 0)

        'Analyze the confirm system
        Call moSystems.Analyze(oADP, oDP.Periodicity, oDP.Compression, 0, oADP.NumRec, bOptimize, tSettings, oSymbol, oResult, oConfirmSignals, Nothing, Nothing)

        'Convert to higher timeframe
        Call oConfirmSignals.ConvertTracks(oDP.Periodicity, oDP.Compression, oADP, oDP, True, False, 0, 0)

        ' Renaming to sID keeps the tracks of different aligned sets apart once they sit in the
        ' same container.
        CType(oConfirmSignals, CVotingSignals).SetUniqueID(sID)
        CType(oConfirmSignals, CVotingSignals).RenameTracks(oDP.Periodicity, oDP.Compression, sID)

        ' Stored under the aligned period and track offset, the same key that
        ' ContainsAlignedSignals checks above.
        CType(oSignals, CVotingSignals).AddAlignedSignals(oAlignPeriod.Periodicity, oAlignPeriod.Compression, nTrackOffset, oConfirmSignals)

    End Sub

    Public Overrides Function NoOptimization() As Boolean
        Dim sKB As String = String.Empty
        Try
            ' Whether optimisation is skipped is decided by the systems block only.
            NoOptimization = moSystems.NoOptimization
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Function

    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            Dim sKB As String = String.Empty
            Try
                ' Returns the same fixed name as Name().
                VBAScriptNotifyName = Name()
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            Dim sKB As String = String.Empty
            Try
                VBAScriptNotifyPriority = enumNotifyPriority.enuLowest
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
                Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
            End Try
        End Get
    End Property

    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
        Dim sKB As String = String.Empty
        Try
            ' Script deletions reach both inner blocks, systems first, as do the change
            ' notifications below.
            Call moSystems.VBAScriptDeleted(nType, sProgID)
            Call moConfirmation.VBAScriptDeleted(nType, sProgID)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
        Dim sKB As String = String.Empty
        Try
            Call moSystems.VBAScriptChanged(anType, asProgID)
            Call moConfirmation.VBAScriptChanged(anType, asProgID)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub

    Public Overrides Sub VBAScriptChangedFinalCall()
        Dim sKB As String = String.Empty
        Try
            ' Passes the closing notification of a script change on to both inner blocks.
            Call moSystems.VBAScriptChangedFinalCall()
            Call moConfirmation.VBAScriptChangedFinalCall()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sKB)
            Call modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sKB, False)
        End Try
    End Sub


    Private Sub DoAssistant()

    End Sub

    ''' <summary>
    ''' Opens the confirmation probe dialog for record nRec. The record must lie within the series,
    ''' for example 0 to 99 for 100 records.
    ''' </summary>
    Private Sub DoVoteProbe(ByVal oSignals As CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As CNSDPBase, ByVal nRec As Integer)
        Dim oConfirmationProbeCtl As ctlBlockConfirmationProbe
        Dim nOptimalTrade As Integer
        Dim nOptimalVariation As Integer

        If nRec > oDP.NumRec - 1 Or nRec < 0 Then
            Exit Sub
        End If
        ' The form constructor receives oConfirmationProbeCtl, which is then handed to
        ' SetupVoteProbe. nOptimalTrade, read after that call, decides whether the dialog shows.
        Dim frmBlockProbe As New frmBlockClassicConfirmationProbe(oConfirmationProbeCtl)
        Call moConfirmation.SetupVoteProbe(oConfirmationProbeCtl, oSignals, dBTEndDate, oDP, nRec, nOptimalTrade, nOptimalVariation)
        ' The dialog appears only if the record nOptimalTrade steps before nRec is still inside
        ' the series. For example, nRec 10 with nOptimalTrade 12 gives -2 and nothing is shown.
        ' The form is disposed either way.
        If nRec - nOptimalTrade >= 0 Then
            Call frmBlockProbe.ShowDialog()
        End If
        Call frmBlockProbe.Dispose()
    End Sub

End Class
